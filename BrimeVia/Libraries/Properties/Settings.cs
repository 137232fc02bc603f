/*
 * Holds the addresses of the three gateway web services as application-scoped settings. They can
 * be read at run time but not set, and they are reached through the shared Default instance. Each
 * getter reads the base indexer under its own property name. When the configuration supplies no
 * value, the attribute default, a loopback address on port 8088, applies. The wsVault, wsVan and
 * VTERM_REPORTING clients copy these values into their Url when they are constructed.
 */
namespace BrimeVia.Libraries.Properties {
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        /// <summary>
        /// Created once in the static initializer and wrapped by Synchronized, so reads from
        /// several threads go through one synchronized instance.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        /// <summary>
        /// The WebServiceUrl marker tags the value as a service address. Application scope means
        /// there is no setter and no per-user override.
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8088/wsVault/wsVault.asmx")]
        public string BrimeVia_Libraries_wsVault_wsVault {
            get {
                return ((string)(this["BrimeVia_Libraries_wsVault_wsVault"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8088/wsVan/wsVan.asmx")]
        public string BrimeVia_Libraries_wsVan_wsVan {
            get {
                return ((string)(this["BrimeVia_Libraries_wsVan_wsVan"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8088/wsVTermReporting/VTERM_REPORTING.asmx")]
        public string BrimeVia_Libraries_wsVTermReporting_VTERM_REPORTING {
            get {
                return ((string)(this["BrimeVia_Libraries_wsVTermReporting_VTERM_REPORTING"]));
            }
        }
    }
}
