namespace BrimeVia.Properties {
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("BrimeVia.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static System.Drawing.Icon Icon_BrimeVia_16x16 {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("Icon_BrimeVia_16x16")));
            }
        }
        
        internal static System.Drawing.Icon BrimeVia {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("BrimeVia")));
            }
        }
        
        internal static System.Drawing.Icon Icon_Progress_16x16_01 {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("Icon_Progress_16x16_01")));
            }
        }
        
        internal static System.Drawing.Icon Icon_Progress_16x16_02 {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("Icon_Progress_16x16_02")));
            }
        }
        
        internal static System.Drawing.Icon Icon_Progress_16x16_03 {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("Icon_Progress_16x16_03")));
            }
        }
        
        internal static System.Drawing.Icon Icon_Progress_16x16_04 {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("Icon_Progress_16x16_04")));
            }
        }
        
        internal static System.Drawing.Icon Icon_Progress_16x16_05 {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("Icon_Progress_16x16_05")));
            }
        }
        
        internal static System.Drawing.Icon Icon_Progress_16x16_06 {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("Icon_Progress_16x16_06")));
            }
        }
    }
}
