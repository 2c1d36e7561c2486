/*
 * Runs OleDb scripts on a caller-supplied connection. Schema, existence and table-creation
 * requests go to one shared DatabasesCreator, whose CurrentConnection is pointed at the given
 * connection before each call.
 */
using System.Data;
using System.Data.OleDb;


namespace MinoLix.SecureMe.WizardLib.DatabaseUtilities
{
	/// <summary>
	/// Summary description for OleDBUtilities.
	/// </summary>
	public class OleDBUtilities
	{
        DatabasesCreator creator;

		public OleDBUtilities()
		{
            creator = new DatabasesCreator();
		}

		/// <summary>
		/// Returns true when the first cell of the first row is anything but the text "0"; no rows
		/// also gives false. For example, a result of 3 gives true and 0 gives false.
		/// </summary>
		public  bool RunCheckScript(System.Data.OleDb.OleDbConnection  oleCon,string script)
		{
			System.Data.OleDb.OleDbDataAdapter da=new System.Data.OleDb.OleDbDataAdapter(script,oleCon);

			System.Data.DataTable dt=new DataTable();
			dt.Locale = System.Globalization.CultureInfo.InvariantCulture;

			da.Fill(dt);

			if(dt.Rows.Count>0)
			{
				if (dt.Rows[0][0].ToString()=="0")
				{
					return false;
				}
				else
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// ExecuteNonQuery needs oleCon open, and any error reaches the caller.
		/// </summary>
		public  void RunOleDBScript(System.Data.OleDb.OleDbConnection  oleCon,string script)
		{

			System.Data.OleDb.OleDbCommand cmd=new System.Data.OleDb.OleDbCommand(script,oleCon);
			cmd.ExecuteNonQuery();

		}

        public bool TablesExits(System.Data.OleDb.OleDbConnection oleCon, string tablesNames)
        {
            creator.CurrentConnection = oleCon;
            return creator.TablesExits(tablesNames);
        }

        /// <summary>
        /// Works once per instance, since the shared creator nulls its helper after a creation run.
        /// </summary>
        public bool CreateDatabaseTables(System.Data.OleDb.OleDbConnection oleCon)
        {
            creator.CurrentConnection = oleCon;
            return creator.CreateDatabaseTables();
        }

        public  DataTable GetSchema(System.Data.OleDb.OleDbConnection oleCon, string collectionName)
        {
            creator.CurrentConnection = oleCon;
            return creator.GetSchema(collectionName);
        }

        public void Dispose()
        {
            creator.Dispose();
        }
	}
}
