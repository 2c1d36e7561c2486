namespace LocalizedResources
{
    using Utilities;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Globalization;
    using System.Resources;

    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), DebuggerNonUserCode]
    internal class StringResources
    {
        private static CultureInfo resourceCulture;
        private static ResourceManager resourceMan;

        internal StringResources()
        {
        }

        static StringResources()
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    ResourceManager manager = new ResourceManager("UgI6Co3ri0PKbeFrPWb.53TApO3Pq5b4J0vbmgi", typeof(StringResources).Assembly);
                    resourceMan = manager;
                }
                return resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static string StringResource01
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RABlAGwAZQB0AGUAUABvAGwAaQBjAHkA"), resourceCulture);
            }
        }

        internal static string StringResource02
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RABlAGwAZQB0AGUAUgBvAGwAZQA="), resourceCulture);
            }
        }

        internal static string StringResource03
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RABlAGwAZQB0AGUAUgBvAGwAZQBGAHIAbwBtAFUAcwBlAHIAcwA="), resourceCulture);
            }
        }

        internal static string StringResource04
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RABlAGwAZQB0AGUAVQBzAGUAcgA="), resourceCulture);
            }
        }

        internal static string StringResource16
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAVQBzAGUAcgBMAGkAcwB0AEkAdABlAG0AcwA="), resourceCulture);
            }
        }

        internal static string StringResource19
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("SQBuAHMAZQByAHQAUgBvAGwAZQA="), resourceCulture);
            }
        }

        internal static string StringResource21
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("SQBuAHMAZQByAHQAVQBzAGUAcgBSAG8AbABlAA=="), resourceCulture);
            }
        }

        internal static string StringResource23
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("TABvAGcASQBuAHMAZQByAHQA"), resourceCulture);
            }
        }

        internal static string StringResource24
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("TABvAGcAUAB1AHIAZwBlAA=="), resourceCulture);
            }
        }

        internal static string StringResource22
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("TABvAGMAawBvAHUAdABVAHMAZQByAA=="), resourceCulture);
            }
        }

        internal static string StringResource18
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("SQBuAHMAZQByAHQAUABvAGwAaQBjAHkA"), resourceCulture);
            }
        }

        internal static string StringResource07
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQATABvAGcAQgB5AEQAZQBzAGMAcgBpAHAAdABpAG8AbgA="), resourceCulture);
            }
        }

        internal static string StringResource09
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAUABvAGwAaQBjAHkA"), resourceCulture);
            }
        }

        internal static string StringResource15
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAVQBzAGUAcgBMAGkAcwB0AA=="), resourceCulture);
            }
        }

        internal static string StringResource17
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAVQBzAGUAcgBSAG8AbABlAHMA"), resourceCulture);
            }
        }

        internal static string StringResource05
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RABlAGwAZQB0AGUAVQBzAGUAcgBSAG8AbABlAHMA"), resourceCulture);
            }
        }

        internal static string StringResource12
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAUgBvAGwAZQBzAA=="), resourceCulture);
            }
        }

        internal static string StringResource20
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("SQBuAHMAZQByAHQAVQBzAGUAcgA="), resourceCulture);
            }
        }

        internal static string StringResource13
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAVQBzAGUAcgA="), resourceCulture);
            }
        }

        internal static string StringResource14
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAVQBzAGUAcgBJAEQA"), resourceCulture);
            }
        }

        internal static string StringResource11
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAUgBvAGwAZQBJAEQA"), resourceCulture);
            }
        }

        internal static string StringResource27
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("VQBwAGQAYQB0AGUAUgBvAGwAZQA="), resourceCulture);
            }
        }

        internal static string StringResource28
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("VQBwAGQAYQB0AGUAVQBzAGUAcgA="), resourceCulture);
            }
        }

        internal static string StringResource25
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("UgBvAGwAZQBFAHgAaQBzAHQAcwA="), resourceCulture);
            }
        }

        internal static string StringResource26
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("VQBuAGkAcQB1AGUAUAB3AGQA"), resourceCulture);
            }
        }

        internal static string StringResource29
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("VQBzAGUAcgBFAHgAaQBzAHQAcwA="), resourceCulture);
            }
        }

        internal static string StringResource06
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQATABvAGcAQgB5AEQAYQB0AGUA"), resourceCulture);
            }
        }

        internal static string StringResource10
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQAUgBvAGwAZQA="), resourceCulture);
            }
        }

        internal static string StringResource08
        {
            get
            {
                return ResourceManager.GetString(TextHelpers.DecodeBase64Unicode("RwBlAHQATABvAGcAQgB5AFUAcwBlAHIA"), resourceCulture);
            }
        }
    }
}
