//------------------------------------------------------------------------------
// Strongly typed accessor of WizardFiles.resx: the wizard's messages, SQL scripts and proxy class
// templates.
//------------------------------------------------------------------------------

namespace MinoLix.SecureMe.Wizard {

    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class WizardFiles {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal WizardFiles() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("MinoLix.SecureMe.Wizard.WizardFiles", typeof(WizardFiles).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string csProxyClass {
            get { return ResourceManager.GetString("csProxyClass", resourceCulture); }
        }

        internal static string errConnection {
            get { return ResourceManager.GetString("errConnection", resourceCulture); }
        }

        internal static string errFile {
            get { return ResourceManager.GetString("errFile", resourceCulture); }
        }

        internal static string errLoadWizzard {
            get { return ResourceManager.GetString("errLoadWizzard", resourceCulture); }
        }

        internal static string errProxy {
            get { return ResourceManager.GetString("errProxy", resourceCulture); }
        }

        internal static string errSavedWizard {
            get { return ResourceManager.GetString("errSavedWizard", resourceCulture); }
        }

        internal static string msgCancelWizard {
            get { return ResourceManager.GetString("msgCancelWizard", resourceCulture); }
        }

        internal static string msgClearGrid {
            get { return ResourceManager.GetString("msgClearGrid", resourceCulture); }
        }

        internal static string msgDeleteRow {
            get { return ResourceManager.GetString("msgDeleteRow", resourceCulture); }
        }

        internal static string msgLoadWizard {
            get { return ResourceManager.GetString("msgLoadWizard", resourceCulture); }
        }

        internal static string msgLoadWizzard2 {
            get { return ResourceManager.GetString("msgLoadWizzard2", resourceCulture); }
        }

        internal static string msgMicrosoftJet {
            get { return ResourceManager.GetString("msgMicrosoftJet", resourceCulture); }
        }

        internal static string msgRebuildTable {
            get { return ResourceManager.GetString("msgRebuildTable", resourceCulture); }
        }

        internal static string msgSavedWizard {
            get { return ResourceManager.GetString("msgSavedWizard", resourceCulture); }
        }

        internal static string ScriptCreateStoredProcedure {
            get { return ResourceManager.GetString("ScriptCreateStoredProcedure", resourceCulture); }
        }

        internal static string ScriptCreateTables {
            get { return ResourceManager.GetString("ScriptCreateTables", resourceCulture); }
        }

        internal static string titleCancelWizard {
            get { return ResourceManager.GetString("titleCancelWizard", resourceCulture); }
        }

        internal static string titleClearGrid {
            get { return ResourceManager.GetString("titleClearGrid", resourceCulture); }
        }

        internal static string titleConection {
            get { return ResourceManager.GetString("titleConection", resourceCulture); }
        }

        internal static string titleDeleteRow {
            get { return ResourceManager.GetString("titleDeleteRow", resourceCulture); }
        }

        internal static string titleErrorProxy {
            get { return ResourceManager.GetString("titleErrorProxy", resourceCulture); }
        }

        internal static string titleRebuildTable {
            get { return ResourceManager.GetString("titleRebuildTable", resourceCulture); }
        }

        internal static string titleWizardValues {
            get { return ResourceManager.GetString("titleWizardValues", resourceCulture); }
        }

        internal static string vbProxyClass {
            get { return ResourceManager.GetString("vbProxyClass", resourceCulture); }
        }
    }
}
