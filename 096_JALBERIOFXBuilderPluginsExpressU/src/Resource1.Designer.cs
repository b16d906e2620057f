namespace JALBERIO.FXBuilder.Plugins.Express.UI {
    using System;

    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resource1 {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resource1() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("JALBERIO.FXBuilder.Plugins.Express.UI.Resource1", typeof(Resource1).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static System.Drawing.Bitmap img_calendar {
            get { return ((System.Drawing.Bitmap)(ResourceManager.GetObject("img_calendar", resourceCulture))); }
        }

        internal static System.Drawing.Bitmap warning {
            get { return ((System.Drawing.Bitmap)(ResourceManager.GetObject("warning", resourceCulture))); }
        }

        internal static System.Drawing.Bitmap ok {
            get { return ((System.Drawing.Bitmap)(ResourceManager.GetObject("ok", resourceCulture))); }
        }

        internal static System.Drawing.Bitmap error {
            get { return ((System.Drawing.Bitmap)(ResourceManager.GetObject("error", resourceCulture))); }
        }

        internal static System.Drawing.Bitmap errorBig {
            get { return ((System.Drawing.Bitmap)(ResourceManager.GetObject("errorBig", resourceCulture))); }
        }
    }
}
