namespace MinoLix.SecureMe.Services.SqlClient
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;

    /// <summary>
    /// Serializable so a row can be copied or stored along with its one field; SqlString values
    /// serialize as they are.
    /// </summary>
    [Serializable()]
    public class _SecurityUsers_GetUserListRow
    {
        
        /// <summary>
        /// Starts as SqlString.Null, so a row built empty or from a closed or null reader reports
        /// IsNull rather than an empty string.
        /// </summary>
        protected System.Data.SqlTypes.SqlString _securityUsers_UserName = System.Data.SqlTypes.SqlString.Null;

        /// <summary>
        /// Initializes a new instance 
        /// </summary>
        public _SecurityUsers_GetUserListRow()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="_SecurityUsers_GetUserListRow"/> class.
        /// </summary>
        /// <param name="reader">The reader.</param>
        public _SecurityUsers_GetUserListRow(SqlDataReader reader)
        {
            LoadFromReader(reader);            
        }        

        static _SecurityUsers_GetUserListRow()
        {
        }

        /// <summary>
        /// Loads from reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        protected void LoadFromReader(SqlDataReader reader)
        {
            // A null or closed reader leaves the row unset instead of throwing.
            if (reader != null && !reader.IsClosed)
            {
                // Column 0 must be the user name; a DBNull there keeps the field as
                // SqlString.Null.
                if (!reader.IsDBNull(0 /* SecurityUsers_UserName */)) 
                    _securityUsers_UserName = reader.GetString(0);
            }
        }
        
        /// <summary>
        /// Gets or sets the security users_ user name.
        /// </summary>
        /// <value>The security users_ user name.</value>
        public System.Data.SqlTypes.SqlString SecurityUsers_UserName
        {
            get
            {
                return _securityUsers_UserName;
            }
            set
            {
                _securityUsers_UserName = value;
            }
        }
    }
}
