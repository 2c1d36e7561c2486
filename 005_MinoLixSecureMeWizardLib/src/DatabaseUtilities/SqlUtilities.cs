/*
 * SqlClient counterpart for running scripts. Schema and table-existence lookups go to a shared
 * DatabasesCreator that is pointed at the given connection on each call.
 */
using System;
using System.Data;
using System.Data.SqlClient;


namespace MinoLix.SecureMe.WizardLib.DatabaseUtilities
{
	/// <summary>
	/// Summary description for SqlUtilities.
	/// </summary>
	public class SqlUtilities
	{
        DatabasesCreator creator;

		public SqlUtilities()
		{
            creator = new DatabasesCreator();
		}
		/// <summary>
		/// A SqlException is written to the console and reported as false. ExecuteNonQuery needs
		/// sqlCon already open.
		/// </summary>
		public  bool RunSqlScript(System.Data.SqlClient.SqlConnection  sqlCon,string script)
		{
			try
			{
				
				System.Data.SqlClient.SqlCommand cmd=new System.Data.SqlClient.SqlCommand(script,sqlCon);
				cmd.ExecuteNonQuery();				
			}
			catch(SqlException e)
			{

				System.Console.WriteLine(e.ToString());
				return false;
			}
			return true;
		}

		/// <summary>
		/// The first column of the first row must hold a boolean (SQL bit) value, because it is
		/// cast to bool; no rows gives false. Fill opens and closes sqlCon itself if it is closed.
		/// </summary>
		public bool RunCheckScript(System.Data.SqlClient.SqlConnection  sqlCon,string script)
		{
            SqlDataAdapter sqlApt = new SqlDataAdapter(script, sqlCon);
            DataTable results = new DataTable();
            results.Locale = System.Globalization.CultureInfo.InvariantCulture;

            sqlApt.Fill(results);

            if ((results.Rows.Count > 0) && (bool)(results.Rows[0][0]))
                return true;
            else
                return false;
		}

        public DataTable GetSchema(System.Data.SqlClient.SqlConnection sqlCon, string collectionName)
        {
            creator.CurrentConnection = sqlCon;
            return creator.GetSchema(collectionName);
        }

        public bool TablesExits(System.Data.SqlClient.SqlConnection sqlCon, string tablesNames)
        {
            creator.CurrentConnection = sqlCon;
            return creator.TablesExits(tablesNames);
        }

        public void Dispose()
        {
            creator.Dispose();
        }
	}
}
