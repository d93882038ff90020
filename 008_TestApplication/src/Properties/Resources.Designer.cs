//------------------------------------------------------------------------------
// Strongly typed access to Properties/Resources.resx (the strings this project reads).
//------------------------------------------------------------------------------

namespace AOConvertLaunchApp.Properties {
    using System;

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resources() {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("AOConvertLaunchApp.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        internal static string ProductCodeAO {
            get {
                return ResourceManager.GetString("ProductCodeAO", resourceCulture);
            }
        }

        internal static string ProductCodeEO {
            get {
                return ResourceManager.GetString("ProductCodeEO", resourceCulture);
            }
        }

        internal static string ProductNameFullAO {
            get {
                return ResourceManager.GetString("ProductNameFullAO", resourceCulture);
            }
        }

        internal static string ProductNameFullEO {
            get {
                return ResourceManager.GetString("ProductNameFullEO", resourceCulture);
            }
        }

        internal static string Year {
            get {
                return ResourceManager.GetString("Year", resourceCulture);
            }
        }
    }
}
