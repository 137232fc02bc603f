namespace BrimeVia.BaseControls.Properties {
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("BrimeVia.BaseControls.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static System.Drawing.Bitmap sageDisabledButton {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("sageDisabledButton")));
            }
        }
        
        internal static System.Drawing.Bitmap sageDisabledButtonLong {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("sageDisabledButtonLong")));
            }
        }
        
        internal static System.Drawing.Bitmap sagePrimaryButton {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("sagePrimaryButton")));
            }
        }
        
        internal static System.Drawing.Bitmap sagePrimaryButtonLong {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("sagePrimaryButtonLong")));
            }
        }
        
        internal static System.Drawing.Bitmap sageSecondaryButton {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("sageSecondaryButton")));
            }
        }
        
        internal static System.Drawing.Bitmap sageSecondaryButtonLong {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("sageSecondaryButtonLong")));
            }
        }
    }
}
