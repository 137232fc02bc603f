/*
 * Adds three per-user settings to the partial Settings class: a capture device file path and two
 * flags. Each property reads and writes the base indexer under a key spelled exactly as the
 * property name, so the two must stay in step. Until a value is stored, the attribute defaults
 * apply: an empty path, and False for both flags.
 */
namespace BrimeVia.Forms.Properties {
    
    
    internal sealed partial class Settings {
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string CurrentCaptureDeviceFilePath {
            get {
                return ((string)(this["CurrentCaptureDeviceFilePath"]));
            }
            set {
                this["CurrentCaptureDeviceFilePath"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ShowCaptureDevicePromptOnLoad {
            get {
                return ((bool)(this["ShowCaptureDevicePromptOnLoad"]));
            }
            set {
                this["ShowCaptureDevicePromptOnLoad"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool SettingsHaveBeenSetByUser {
            get {
                return ((bool)(this["SettingsHaveBeenSetByUser"]));
            }
            set {
                this["SettingsHaveBeenSetByUser"] = value;
            }
        }
    }
}
