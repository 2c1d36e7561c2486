/*
 * Serves localized strings from an embedded resource set. The first read of ResourceManager builds
 * a ResourceManager bound to this class's assembly and caches it in a static field. Every text
 * property decodes its lookup key with Utilities.TextHelpers.DecodeBase64Unicode and asks that
 * manager for the string in the culture held by Culture. Culture and the manager are static, so
 * all callers share one lookup state, and no instance is needed to read any member.
 */
namespace Localization {
    
    
    /// <summary>
    /// DebuggerNonUserCode makes debuggers treat these members as non-user code, so stepping with
    /// Just My Code passes over them.
    /// </summary>
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
    internal class ResourceStrings {
        
        /// <summary>
        /// Cached manager; stays null until ResourceManager is first read, then every later read
        /// reuses the stored instance.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        
        /// <summary>
        /// Culture used by every lookup; it starts as null, which makes ResourceManager.GetString
        /// use the calling thread's CurrentUICulture.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        /// <summary>
        /// Internal and empty: the class keeps no instance state, so creating an instance gives
        /// access to nothing beyond the static members.
        /// </summary>
        internal ResourceStrings() {
        }
        
        /// <summary>
        /// EditorBrowsable(Advanced) lets editors hide this member from ordinary completion lists;
        /// it has no effect at run time.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // ReferenceEquals tests for null without going through any equality operator, and
                // the manager is built only when nothing is cached yet.
                if (object.ReferenceEquals(resourceMan, null)) {
                    // The base name given here must match the manifest name of the embedded
                    // resource in this assembly; if no resource set can be found for it, GetString
                    // throws MissingManifestResourceException on the first lookup, not here.
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("ZiTBAB6BXyOPnErYhrS.UZrXF66YBWgZklUnxqj", typeof(ResourceStrings).Assembly);
                    // There is no lock: if two threads make the first call together, each may
                    // build a manager, and the one stored last is what later reads get.
                    resourceMan = temp;
                }
                // After the first call this returns the same cached instance every time.
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                // Returns whatever was last assigned, or null if nothing was, which means lookups
                // follow the current UI culture.
                return resourceCulture;
            }
            set {
                // The value is stored in a static field, so a change here alters the language of
                // every later lookup in the process, on all threads, and not only for the caller.
                resourceCulture = value;
            }
        }
        
        /// <summary>
        /// First of 45 read-only text accessors built the same way; they differ only in the encoded
        /// key passed to the manager.
        /// </summary>
        internal static string ResourceText01 {
            get {
                // The key is decoded again on every read, with no caching, and then looked up for
                // resourceCulture; if the key is missing from every culture in the fallback chain,
                // GetString returns null and does not throw.
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AEQAdQByAGEAdABpAG8AbgBEAGUAcwBjAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText02 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AEQAdQByAGEAdABpAG8AbgBEAGkAcwBhAGIAbABlAGQA"), resourceCulture);
            }
        }
        
        internal static string ResourceText03 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AEQAdQByAGEAdABpAG8AbgBFAG4AYQBiAGwAZQBkAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText04 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AEQAdQByAGEAdABpAG8AbgBMAG8AbgBnAEQAZQBzAGMA"), resourceCulture);
            }
        }
        
        internal static string ResourceText05 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AEQAdQByAGEAdABpAG8AbgBUAHIAYQBpAGwA"), resourceCulture);
            }
        }
        
        internal static string ResourceText06 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AFQAaAByAGUAcwBoAG8AbABkAEQAZQBzAGMA"), resourceCulture);
            }
        }
        
        internal static string ResourceText07 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AFQAaAByAGUAcwBoAG8AbABkAEQAaQBzAGEAYgBsAGUAZAA="), resourceCulture);
            }
        }
        
        internal static string ResourceText08 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AFQAaAByAGUAcwBoAG8AbABkAEUAbgBhAGIAbABlAGQA"), resourceCulture);
            }
        }
        
        internal static string ResourceText09 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AFQAaAByAGUAcwBoAG8AbABkAEwAbwBuAGcARABlAHMAYwA="), resourceCulture);
            }
        }
        
        internal static string ResourceText10 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("QQBjAGMAbwB1AG4AdABMAG8AYwBrAG8AdQB0AFQAaAByAGUAcwBoAG8AbABkAFQAcgBhAGkAbAA="), resourceCulture);
            }
        }
        
        internal static string ResourceText11 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("RQBuAGYAbwByAGMAZQBQAGEAcwBzAHcAbwByAGQASABpAHMAdABvAHIAeQBEAGUAcwBjAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText12 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("RQBuAGYAbwByAGMAZQBQAGEAcwBzAHcAbwByAGQASABpAHMAdABvAHIAeQBEAGkAcwBhAGIAbABlAGQA"), resourceCulture);
            }
        }
        
        internal static string ResourceText13 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("RQBuAGYAbwByAGMAZQBQAGEAcwBzAHcAbwByAGQASABpAHMAdABvAHIAeQBFAG4AYQBiAGwAZQBkAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText14 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("RQBuAGYAbwByAGMAZQBQAGEAcwBzAHcAbwByAGQASABpAHMAdABvAHIAeQBMAG8AbgBnAEQAZQBzAGMA"), resourceCulture);
            }
        }
        
        internal static string ResourceText15 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("RQBuAGYAbwByAGMAZQBQAGEAcwBzAHcAbwByAGQASABpAHMAdABvAHIAeQBUAHIAYQBpAGwA"), resourceCulture);
            }
        }
        
        internal static string ResourceText16 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TABvAGcARgBhAGkAbABlAGQATABvAGcAaQBuAHMARABlAHMAYwA="), resourceCulture);
            }
        }
        
        internal static string ResourceText17 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TABvAGcARgBhAGkAbABlAGQATABvAGcAaQBuAHMATABvAG4AZwBEAGUAcwBjAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText18 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBhAHgATABvAGcAaQBuAEEAdAB0AGUAbQBwAHQAcwBEAGUAcwBjAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText19 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBhAHgATABvAGcAaQBuAEEAdAB0AGUAbQBwAHQAcwBEAGkAcwBhAGIAbABlAGQA"), resourceCulture);
            }
        }
        
        internal static string ResourceText20 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBhAHgATABvAGcAaQBuAEEAdAB0AGUAbQBwAHQAcwBFAG4AYQBiAGwAZQBkAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText21 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBhAHgATABvAGcAaQBuAEEAdAB0AGUAbQBwAHQAcwBMAG8AbgBnAEQAZQBzAGMA"), resourceCulture);
            }
        }
        
        internal static string ResourceText22 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBhAHgATABvAGcAaQBuAEEAdAB0AGUAbQBwAHQAcwBUAHIAYQBpAGwA"), resourceCulture);
            }
        }
        
        internal static string ResourceText23 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBpAG4AaQBtAHUAbQBQAGEAcwBzAHcAbwByAGQATABlAG4AZwB0AGgARABlAHMAYwA="), resourceCulture);
            }
        }
        
        internal static string ResourceText24 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBpAG4AaQBtAHUAbQBQAGEAcwBzAHcAbwByAGQATABlAG4AZwB0AGgARABpAHMAYQBiAGwAZQBkAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText25 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBpAG4AaQBtAHUAbQBQAGEAcwBzAHcAbwByAGQATABlAG4AZwB0AGgARQBuAGEAYgBsAGUAZAA="), resourceCulture);
            }
        }
        
        internal static string ResourceText26 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBpAG4AaQBtAHUAbQBQAGEAcwBzAHcAbwByAGQATABlAG4AZwB0AGgATABvAG4AZwBEAGUAcwBjAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText27 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("TQBpAG4AaQBtAHUAbQBQAGEAcwBzAHcAbwByAGQATABlAG4AZwB0AGgAVAByAGEAaQBsAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText28 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEMAaABhAG4AZwBlAFAAcgBvAG0AcAB0AEQAYQB5AHMARABlAHMAYwA="), resourceCulture);
            }
        }
        
        internal static string ResourceText29 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEMAaABhAG4AZwBlAFAAcgBvAG0AcAB0AEQAYQB5AHMARABpAHMAYQBiAGwAZQBkAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText30 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEMAaABhAG4AZwBlAFAAcgBvAG0AcAB0AEQAYQB5AHMARQBuAGEAYgBsAGUAZAA="), resourceCulture);
            }
        }
        
        internal static string ResourceText31 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEMAaABhAG4AZwBlAFAAcgBvAG0AcAB0AEQAYQB5AHMATABvAG4AZwBEAGUAcwBjAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText32 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEMAaABhAG4AZwBlAFAAcgBvAG0AcAB0AEQAYQB5AHMAVAByAGEAaQBsAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText33 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEMAbwBtAHAAbABlAHgAaQB0AHkAUgBlAHEAdQBpAHIAZQBkAEQAZQBzAGMA"), resourceCulture);
            }
        }
        
        internal static string ResourceText34 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEMAbwBtAHAAbABlAHgAaQB0AHkAUgBlAHEAdQBpAHIAZQBkAEwAbwBuAGcARABlAHMAYwA="), resourceCulture);
            }
        }
        
        internal static string ResourceText35 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEUAeABwAGkAcgBhAHQAaQBvAG4ARABhAHkAcwBEAGUAcwBjAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText36 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEUAeABwAGkAcgBhAHQAaQBvAG4ARABhAHkAcwBEAGkAcwBhAGIAbABlAGQA"), resourceCulture);
            }
        }
        
        internal static string ResourceText37 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEUAeABwAGkAcgBhAHQAaQBvAG4ARABhAHkAcwBFAG4AYQBiAGwAZQBkAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText38 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEUAeABwAGkAcgBhAHQAaQBvAG4ARABhAHkAcwBMAG8AbgBnAEQAZQBzAGMA"), resourceCulture);
            }
        }
        
        internal static string ResourceText39 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAEUAeABwAGkAcgBhAHQAaQBvAG4ARABhAHkAcwBUAHIAYQBpAGwA"), resourceCulture);
            }
        }
        
        internal static string ResourceText40 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("VQBzAGUAQwBvAG0AYgBvAEYAbwByAEwAbwBnAG8AbgBEAGUAcwBjAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText41 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("VQBzAGUAQwBvAG0AYgBvAEYAbwByAEwAbwBnAG8AbgBEAGkAcwBhAGIAbABlAGQA"), resourceCulture);
            }
        }
        
        internal static string ResourceText42 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("VQBzAGUAQwBvAG0AYgBvAEYAbwByAEwAbwBnAG8AbgBFAG4AYQBiAGwAZQBkAA=="), resourceCulture);
            }
        }
        
        internal static string ResourceText43 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("VQBzAGUAQwBvAG0AYgBvAEYAbwByAEwAbwBnAG8AbgBMAG8AbgBnAEQAZQBzAGMA"), resourceCulture);
            }
        }
        
        internal static string ResourceText44 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("VwBlAGwAYwBvAG0AZQBNAGUAcwBzAGEAZwBlAEQAZQBzAGMA"), resourceCulture);
            }
        }
        
        /// <summary>
        /// Last of the 45 accessors; it follows the same decode-then-lookup pattern, and a missing
        /// key gives null in the same way.
        /// </summary>
        internal static string ResourceText45 {
            get {
                return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("VwBlAGwAYwBvAG0AZQBNAGUAcwBzAGEAZwBlAEwAbwBuAGcARABlAHMAYwA="), resourceCulture);
            }
        }
    }
}
