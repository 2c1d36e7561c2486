/*
 * Serializable bag of wizard settings: pass phrase, salt and initial-vector strings, connection
 * string and database client, project language and path, hash algorithm, license key, and the
 * authorization and custom-field lists. The file also holds the Authorization record that the
 * first list contains. The properties only store and return values, with no checks, so any
 * consistency between settings is left to callers.
 */
using System;

namespace MinoLix.SecureMe.WizardLib
{
    [Serializable]
    public class SecureMeSettings
    {
        /// <summary>
        /// Text settings start as empty strings, so readers get "" rather than null unless null is
        /// assigned.
        /// </summary>
        string passPhrase = string.Empty;
        string saltValue = string.Empty;
        string initialVector = string.Empty;

        string m_connectionString = string.Empty;
        ProjectLanguageType m_ProjectLanguage;
        HashAlgorithmType hashAlgorithm;
        string projectPath = string.Empty;
        /// <summary>
        /// These are public array fields, not properties. XmlSerializer writes public fields as
        /// well as properties, and both arrays stay null until assigned.
        /// </summary>
        public Authorization[] authorizationCollection;
        private string proxyClassFile = string.Empty;
        /// <summary>
        /// Defaults to SqlClient when never set or absent from loaded XML; ProjectLanguage instead
        /// defaults to CSharp, its first enum member.
        /// </summary>
        private DBClientType dbClient = DBClientType.SqlClient;
        private string globalLanguage = string.Empty;
        /// <summary>
        /// Starts true, so it is false only when explicitly set.
        /// </summary>
        private bool rebuildTables = true;
        public CustomField[] customFieldCollection;

        /// <summary>
        /// The parameterless constructor keeps every field initializer; XmlSerializer calls it
        /// before filling in values from XML.
        /// </summary>
        public SecureMeSettings()
        {
        }

        #region New Public Properties

        public string PassPhrase
        {
            get
            {
                return passPhrase;
            }
            set
            {
                passPhrase = value;
            }
        }

        public string SaltValue
        {
            get
            {
                return saltValue;
            }
            set
            {
                saltValue = value;
            }
        }

        public string InitialVector
        {
            get
            {
                return initialVector;
            }
            set
            {
                initialVector = value;
            }
        }

        public bool RebuildTables
        {
            get
            {
                return rebuildTables;
            }
            set
            {
                rebuildTables = value;
            }
        }

        #endregion

        #region Old Public Properties

        public string ConnectionString
        {
            get
            {
                return m_connectionString;
            }
            set
            {
                m_connectionString = value;
            }
        }

        public ProjectLanguageType ProjectLanguage
        {
            get
            {
                return m_ProjectLanguage;
            }
            set
            {
                m_ProjectLanguage = value;
            }
        }

        public HashAlgorithmType HashAlgorithm
        {
            get
            {
                return hashAlgorithm;
            }
            set
            {
                hashAlgorithm = value;
            }
        }

        public string GlobalLanguage
        {
            get
            {
                return globalLanguage;
            }
            set
            {
                globalLanguage = value;
            }
        }

        public DBClientType DBClient
        {
            get
            {
                return dbClient;
            }
            set
            {
                dbClient = value;
            }
        }

        public string ProjectPath
        {
            get
            {
                return projectPath;
            }
            set
            {
                projectPath = value;
            }
        }

        public string ProxyClassFile
        {
            get
            {
                return proxyClassFile;
            }
            set
            {
                proxyClassFile = value;
            }
        }

        /// <summary>
        /// An auto-property with no initializer, so it is null rather than empty until set.
        /// </summary>
        public string LicenseKey { get; set; }

        #endregion
    }

	/// <summary>
	/// One authorization entry: an integer key with name, description and category text. The
	/// parameterless constructor lets XmlSerializer rebuild entries, and the four-argument one
	/// fills every field at once.
	/// </summary>
	[Serializable]
	public class Authorization
	{
		private int _key;
		private string _name;
		private string _description;
		private string _category;

		public Authorization()
		{
		}

		public Authorization(         int  key, 
                                  string  name, 
                             string  description, 
		                         string  category) 
		{
			_key         = key;
			_name        = name;
			_description = description;
			_category    = category;
		}

		public int Key
		{
			get
			{
				return _key;
			}
			set
			{
				_key = value;
			}
		}

		public string AuthorizationName
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}

		public string Description
		{
			get
			{
				return _description;
			}
			set
			{
				_description = value;
			}
		}

		public string Category
		{
			get
			{
				return _category;
			}
			set
			{
				_category = value;
			}
		}
	}
}
