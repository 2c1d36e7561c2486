//------------------------------------------------------------------------------
// Strongly typed accessor of Properties/Resources.resx: the wizard's images (blank placeholders).
//------------------------------------------------------------------------------

namespace MinoLix.SecureMe.Wizard.Properties {

    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resources() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("MinoLix.SecureMe.Wizard.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static global::System.Drawing.Bitmap Add_24 {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("Add_24", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap Approved {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("Approved", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap ArrowLeft {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("ArrowLeft", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap ArrowRight {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("ArrowRight", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap CODEFILE {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("CODEFILE", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap CleanUp_24 {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("CleanUp_24", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap Copy {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("Copy", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap DATABASE {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("DATABASE", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap Delete_24 {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("Delete_24", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap DocumentsCheckOut {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("DocumentsCheckOut", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap FolderOpenFile {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("FolderOpenFile", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap Information {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("Information", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap KEY {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("KEY", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap Save2 {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("Save2", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap SymbolSecurity {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("SymbolSecurity", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap Symbol_Check_2 {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("Symbol_Check_2", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap ThumbsDown {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("ThumbsDown", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap ThumbsUp {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("ThumbsUp", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap UserHomeGroup {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("UserHomeGroup", resourceCulture))); }
        }

        internal static global::System.Drawing.Bitmap WindowDialog {
            get { return ((global::System.Drawing.Bitmap)(ResourceManager.GetObject("WindowDialog", resourceCulture))); }
        }
    }
}
