/*
 * Exposes the strings of one embedded resource set as static read-only properties, each of which
 * looks up a fixed key through a single lazily created ResourceManager. Callers may set Culture
 * first to choose a language; otherwise each lookup uses the current UI culture. Every property
 * goes back to the ResourceManager on each read, so only the manager is cached, not the text. A
 * key that is absent from all the resources yields null rather than an exception.
 */
using System.Reflection;

namespace LocalizedResources2
{
	[global::System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
	[global::System.Diagnostics.DebuggerNonUserCode]
	internal class LocalizedStrings
	{
		/// <summary>
		/// Stays null until the first read of ResourceManager, then holds the one manager that
		/// every property shares.
		/// </summary>
		private static global::System.Resources.ResourceManager resourceMan;

		/// <summary>
		/// Culture passed to every lookup. Its starting value is null, which makes ResourceManager
		/// use the thread's current UI culture.
		/// </summary>
		private static global::System.Globalization.CultureInfo resourceCulture;

		/// <summary>
		/// All members are static, so an instance carries no state and this constructor does
		/// nothing.
		/// </summary>
		internal LocalizedStrings()
		{
		}

		[global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				// Reference comparison avoids any overloaded equality. Once the field is filled,
				// this branch is skipped and the cached manager is returned.
				if (object.ReferenceEquals(resourceMan, null))
				{
					// Resources are found by this base name inside the assembly that defines this
					// class. The constructor does not check that they exist; a bad name surfaces
					// later as a MissingManifestResourceException on the first GetString.
					global::System.Resources.ResourceManager resourceManager = new global::System.Resources.ResourceManager("aXkoxwSaNQURLCVfc3f.0Z14QHSMWvkIt8fPKal", typeof(LocalizedStrings).Assembly);
					resourceMan = resourceManager;
				}
				return resourceMan;
			}
		}

		[global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Advanced)]
		internal static global::System.Globalization.CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				// Because the field is static, setting this changes the language for every later
				// property read in the process. Strings already returned keep their old text.
				resourceCulture = value;
			}
		}

		internal static string LocalizedText01
		{
			get
			{
				// The key is decoded from its Base64 form on every read, then passed with the
				// chosen culture to GetString. The decoded text must match the resource entry's
				// name exactly, or the result is null.
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YQBjAGMAbwB1AG4AdABkAGkAcwBhAGIAbABlAGQA"), resourceCulture);
			}
		}

		internal static string LocalizedText02
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YQBjAGMAbwB1AG4AdABoAGEAcwBiAGUAZQBuAGwAbwBjAGsAZQBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText03
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YQBsAGwAYwBhAHQAZQBnAG8AcgBpAGUAcwA="), resourceCulture);
			}
		}

		internal static string LocalizedText04
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YQB0AHQAZQBtAHAAdABzAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText05
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YwBoAGEAcgBhAGMAdABlAHIAcwA="), resourceCulture);
			}
		}

		internal static string LocalizedText06
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YwBsAGUAYQByAGwAbwBnAG0AcwBnAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText07
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YwBvAG4AZgBpAHIAbQBkAGUAbABlAHQAZQByAG8AbABlAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText08
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YwBvAG4AZgBpAHIAbQBkAGUAbABlAHQAZQB1AHMAZQByAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText09
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YwBvAG4AbgBlAGMAdABpAG8AbgBlAHIAcgBvAHIAZgBvAHIAdQBzAGUAcgA="), resourceCulture);
			}
		}

		internal static string LocalizedText10
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("YwB1AHMAdABvAG0AZgBpAGUAbABkAHMA"), resourceCulture);
			}
		}

		internal static string LocalizedText11
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("ZABhAHkAcwA="), resourceCulture);
			}
		}

		internal static string LocalizedText12
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("ZABlAGwAZQB0AGUAcgBvAGwAZQA="), resourceCulture);
			}
		}

		internal static string LocalizedText13
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("ZABlAGwAZQB0AGUAdQBzAGUAcgA="), resourceCulture);
			}
		}

		internal static string LocalizedText14
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("ZQByAHIAbwByAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText15
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("ZQByAHIAbwByAGkAbgBpAHQAaQBhAGwAaQB6AGkAbgBnAGMAbwBtAHAAbwBuAGUAbgB0AA=="), resourceCulture);
			}
		}

		internal static string LocalizedText16
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("aQBuAHYAYQBsAGkAZABzAGUAbABlAGMAdABpAG8AbgA="), resourceCulture);
			}
		}

		internal static string LocalizedText17
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("aQBuAHYAYQBsAGkAZAB1AHMAZQByAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText18
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcA"), resourceCulture);
			}
		}

		internal static string LocalizedText19
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAYwBsAGUAYQByAGUAZAA="), resourceCulture);
			}
		}

		internal static string LocalizedText20
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAaQBuAHYAYQBsAGkAZABsAG8AZwBpAG4AYQB0AHQAZQBtAHAAdAA="), resourceCulture);
			}
		}

		internal static string LocalizedText21
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAbgBlAHcAdQBzAGUAcgBhAGQAZABlAGQA"), resourceCulture);
			}
		}

		internal static string LocalizedText22
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAbwBuAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText23
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAcABvAGwAaQBjAGkAZQBzAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText24
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAcABvAGwAaQBjAGkAZQBzAGMAaABhAG4AZwBlAGQA"), resourceCulture);
			}
		}

		internal static string LocalizedText25
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAcgBvAGwAZQBkAGUAbABlAHQAZQBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText26
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAcgBvAGwAZQBpAG4AcwBlAHIAdABlAGQA"), resourceCulture);
			}
		}

		internal static string LocalizedText27
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAcgBvAGwAZQB1AHAAZABhAHQAZQBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText28
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAdQBzAGUAcgBhAGMAYwBvAHUAbgB0AGwAbwBjAGsAZQBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText29
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAdQBzAGUAcgBjAGgAYQBuAGcAZQBkAHAAdwBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText30
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAdQBzAGUAcgBsAG8AZwBnAGUAZABvAGYAZgA="), resourceCulture);
			}
		}

		internal static string LocalizedText31
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAdQBzAGUAcgBsAG8AZwBpAG4A"), resourceCulture);
			}
		}

		internal static string LocalizedText32
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAdQBzAGUAcgB1AHAAZABhAHQAZQBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText33
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bABvAGcAdQBzAGUAcgB3AGEAcwBkAGUAbABlAHQAZQBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText34
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bQBpAG4AdQB0AGUAcwA="), resourceCulture);
			}
		}

		internal static string LocalizedText35
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bgBlAHcAcgBvAGwAZQA="), resourceCulture);
			}
		}

		internal static string LocalizedText36
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bgBlAHcAdQBzAGUAcgA="), resourceCulture);
			}
		}

		internal static string LocalizedText37
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bgBvAGkAdABlAG0AcwBlAGwAZQBjAHQAZQBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText38
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("bgBvAHQAYQBwAHAAbABpAGMAYQBiAGwAZQA="), resourceCulture);
			}
		}

		internal static string LocalizedText39
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText40
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAGUAeABwAGkAcgBhAHQAaQBvAG4A"), resourceCulture);
			}
		}

		internal static string LocalizedText41
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAG4AbwBtAGEAdABjAGgA"), resourceCulture);
			}
		}

		internal static string LocalizedText42
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAG4AbwB0AGMAbwBtAHAAbABlAHgA"), resourceCulture);
			}
		}

		internal static string LocalizedText43
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAG4AbwB0AHUAbgBpAHEAdQBlAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText44
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAG4AbwB0AHUAbgBpAHEAdQBlAGEAZABtAGkAbgA="), resourceCulture);
			}
		}

		internal static string LocalizedText45
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAHIAZQBwAGUAYQB0AGUAZAA="), resourceCulture);
			}
		}

		internal static string LocalizedText46
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAHIAZQBxAHUAaQByAGUAZAA="), resourceCulture);
			}
		}

		internal static string LocalizedText47
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAHMAcgBlAG0AZQBtAGIAZQByAGUAZAA="), resourceCulture);
			}
		}

		internal static string LocalizedText48
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAHQAbwBvAHMAaABvAHIAdAA="), resourceCulture);
			}
		}

		internal static string LocalizedText49
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABhAHMAcwB3AG8AcgBkAHcAaQBsAGwAZQB4AHAAaQByAGUA"), resourceCulture);
			}
		}

		internal static string LocalizedText50
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABvAGwAaQBjAHkAYwBoAGEAbgBnAGUAZAA="), resourceCulture);
			}
		}

		internal static string LocalizedText51
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABvAGwAaQBjAHkAYwBoAGEAbgBnAGUAbABhAGIAZQBsAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText52
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cABvAGwAaQBjAHkAcwBhAHYAZQBlAHIAcgBvAHIA"), resourceCulture);
			}
		}

		internal static string LocalizedText53
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cQB1AGUAcgB5AGUAcgByAG8AcgBmAG8AcgB1AHMAZQByAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText54
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cgBvAGwAZQBhAGwAcgBlAGEAZAB5AGUAeABpAHMAdABzAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText55
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cgBvAGwAZQBuAGEAbQBlAGkAcwByAGUAcQB1AGkAcgBlAGQA"), resourceCulture);
			}
		}

		internal static string LocalizedText56
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cwBhAHYAZQBwAG8AbABpAGMAeQBjAGgAYQBuAGcAZQBzAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText57
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cwBhAHYAZQBwAG8AbABpAGMAeQBsAGEAYgBlAGwA"), resourceCulture);
			}
		}

		internal static string LocalizedText58
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cwBlAGMAdQByAGkAdAB5AA=="), resourceCulture);
			}
		}

		internal static string LocalizedText59
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("cwBlAGMAdQByAGkAdAB5AGMAbwBuAHMAbwBsAGUA"), resourceCulture);
			}
		}

		internal static string LocalizedText60
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UwBlAGMAdQByAGkAdAB5AFMAeQBzAHQAZQBtAEwAbwBnAGcAaQBuAGcA"), resourceCulture);
			}
		}

		internal static string LocalizedText61
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UwBlAGMAdQByAGkAdAB5AFMAeQBzAHQAZQBtAEwAbwBnAG8AbgBMAG8AZwBPAGYAZgA="), resourceCulture);
			}
		}

		internal static string LocalizedText62
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UwBlAGMAdQByAGkAdAB5AFMAeQBzAHQAZQBtAFIAbwBsAGUAcwA="), resourceCulture);
			}
		}

		internal static string LocalizedText63
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("UwBlAGMAdQByAGkAdAB5AFMAeQBzAHQAZQBtAFUAcwBlAHIAcwA="), resourceCulture);
			}
		}

		internal static string LocalizedText64
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("dQBzAGUAcgBhAGwAcgBlAGEAZAB5AGUAeABpAHMAdABzAA=="), resourceCulture);
			}
		}

		internal static string LocalizedText65
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("dQBzAGUAcgBuAGEAbQBlAHIAZQBxAHUAaQByAGUAZAA="), resourceCulture);
			}
		}

		internal static string LocalizedText66
		{
			get
			{
				return ResourceManager.GetString(Utilities.TextHelpers.DecodeBase64Unicode("dwBlAGwAYwBvAG0AZQBtAGUAcwBzAGEAZwBlAA=="), resourceCulture);
			}
		}

		/// <summary>
		/// Unlike the numbered properties, this one passes its key as a plain literal. The resource
		/// entry must carry exactly this name, with matching case, because the manager's IgnoreCase
		/// stays at its default of false.
		/// </summary>
		internal static string PasswordAlreadyUsedText
		{
			get
			{
				return ResourceManager.GetString("PasswordAlreadyUsedText", resourceCulture);
			}
		}
	}
}
