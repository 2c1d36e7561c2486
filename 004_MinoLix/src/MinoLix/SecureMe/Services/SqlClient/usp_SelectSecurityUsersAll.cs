using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using Utilities;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Represents the usp_SelectSecurityUsersAll stored procedure.
	/// </summary>
	public class usp_SelectSecurityUsersAll
	{
		#region Fields

		/// <summary>
		/// Stays 0 until a call completes and the driver reports a non-null return parameter; a
		/// later call that gets no value leaves the previous one in place.
		/// </summary>
		protected int _returnValue;
		protected string _connectionString = string.Empty;
		/// <summary>
		/// -1 means no count has been taken yet; ExecuteReader never sets it, so it stays -1 (or
		/// keeps the previous call's value) after that method.
		/// </summary>
		protected int _recordsAffected = -1;

		#endregion // Fields

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="usp_SelectSecurityUsersAll"/> class.
		/// </summary>
		public usp_SelectSecurityUsersAll() {}

		/// <summary>
		/// Initializes a new instance of the <see cref="usp_SelectSecurityUsersAll"/> class.
		/// </summary>
		public usp_SelectSecurityUsersAll(string connectionString)
		{
			this.ConnectionString = connectionString;
		}

		#endregion // Constructors

		#region Instance Properties

		/// <summary>
		/// Gets or sets the connection string.
		/// </summary>
		/// <value>
		/// The connection string.
		/// </value>
		public string ConnectionString
		{
			get { return _connectionString; }
			set { _connectionString = value; }
		}

		/// <summary>
		/// Gets the stored procedure return value.
		/// </summary>
		public int ReturnValue
		{
			get { return _returnValue; }
		}
		// Returns the number of records affected by the query.
		public int RecordsAffected
		{
			get { return _recordsAffected; }
		}

		#endregion // Instance Properties

		#region Instance Methods

		/// <summary>
		/// Executes the stored procedure and returns a <see cref="SqlDataReader"/> instance.
		/// </summary>
		/// <remarks>
		/// The returned <see cref="SqlDataReader"/> instance is configured to automatically
		/// close the <see cref="SqlConnection"/> when the <see cref="SqlDataReader.Close"/> method is called.
		/// </remarks>
		/// <returns>A <see cref="SqlDataReader"/> instance containing the results returned by the stored procedure.</returns>
		public virtual SqlDataReader ExecuteReader()
		{
			SqlDataReader __sqlDataReader = null;

			SqlCommand __sqlCommand = new SqlCommand();
			SqlConnection __sqlConnection = new SqlConnection(this.ConnectionString);
			try
			{
				__sqlCommand.Connection = __sqlConnection;
				__sqlCommand.CommandText =
					TextHelpers.DecodeBase64Unicode("WwBkAGIAbwBdAC4AWwB1AHMAcABfAFMAZQBsAGUAYwB0AFMAZQBjAHUAcgBpAHQAeQBVAHMAZQByAHMAQQBsAGwAXQA=");
				__sqlCommand.CommandType = CommandType.StoredProcedure;
				SqlParameter __sqlParameter;
				__sqlParameter = __sqlCommand.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABSAEUAVABVAFIATgBfAFYAQQBMAFUARQA="), SqlDbType.Int);
				__sqlParameter.Direction = ParameterDirection.ReturnValue;

				__sqlConnection.Open();
				// CloseConnection ties the connection's lifetime to the reader: the caller owns
				// the reader and must close or dispose it, or the connection stays open.
				__sqlDataReader = __sqlCommand.ExecuteReader(CommandBehavior.CloseConnection);

				// The return-value parameter is normally filled only after the reader is closed,
				// so this check usually finds no value and ReturnValue keeps its earlier value.
				if (__sqlParameter.Value != null && __sqlParameter.Value != DBNull.Value)
				{
					_returnValue = (int)__sqlParameter.Value;
				}
			}
			finally
			{
				// Disposing the command here does not close the connection, which the still-open
				// reader is using. If Open or ExecuteReader threw, no reader owns the connection,
				// so it is disposed here.
				if (__sqlDataReader == null)
				{
					__sqlConnection.Dispose();
				}
				__sqlCommand.Dispose();
			}

			return __sqlDataReader;
		}

		/// <summary>
		/// Executes the stored procedure, returing the results in a <see cref="DataSet"/>.
		/// </summary>
		/// <returns>A <see cref="DataSet"/> instance containing the results returned by the stored procedure.</returns>
		public virtual DataSet ExecuteDataSet()
		{
			DataSet __dataSet = new DataSet();

			SqlCommand __sqlCommand = new SqlCommand();
			SqlConnection __sqlConnection = new SqlConnection(this.ConnectionString);
			try
			{
				__sqlCommand.Connection = __sqlConnection;
				__sqlCommand.CommandText =
					TextHelpers.DecodeBase64Unicode("WwBkAGIAbwBdAC4AWwB1AHMAcABfAFMAZQBsAGUAYwB0AFMAZQBjAHUAcgBpAHQAeQBVAHMAZQByAHMAQQBsAGwAXQA=");
				__sqlCommand.CommandType = CommandType.StoredProcedure;
				SqlParameter __sqlParameter;
				__sqlParameter = __sqlCommand.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABSAEUAVABVAFIATgBfAFYAQQBMAFUARQA="), SqlDbType.Int);
				__sqlParameter.Direction = ParameterDirection.ReturnValue;

				__sqlConnection.Open();
				// Fill opens a closed connection itself and leaves an already open one open, so
				// the finally block below must close it.
				SqlDataAdapter __sqlDataAdapter = new SqlDataAdapter(__sqlCommand);
				__sqlDataAdapter.Fill(__dataSet);
 				// Tables[0] assumes the procedure returns at least one result set; with none this
 				// throws. The value is the row count of the first table, not a database
 				// affected-row count.
 				_recordsAffected = __dataSet.Tables[0].Rows.Count;

				// Fill has consumed and closed its reader by now, so the return parameter can be
				// read here.
				if (__sqlParameter.Value != null && __sqlParameter.Value != DBNull.Value)
				{
					_returnValue = (int)__sqlParameter.Value;
				}
			}
			finally
			{
			    if (__sqlConnection.State == ConnectionState.Open) 
	                __sqlConnection.Close();
				__sqlConnection.Dispose();
				__sqlCommand.Dispose();
			}

			return __dataSet;
		}

		/// <summary>
		/// Executes the stored procedure and loads the results into a <see cref="usp_SelectSecurityUsersAllRowCollection"/>.
		/// </summary>
		/// <returns>A <see cref="usp_SelectSecurityUsersAllRowCollection"/> instance containing the results of the stored procedure.</returns>
		public virtual usp_SelectSecurityUsersAllRowCollection Execute()
		{
			usp_SelectSecurityUsersAllRowCollection __rowCollection = new usp_SelectSecurityUsersAllRowCollection();

			SqlCommand __sqlCommand = new SqlCommand();
			SqlConnection __sqlConnection = new SqlConnection(this.ConnectionString);
			try
			{
				__sqlCommand.Connection = __sqlConnection;
				__sqlCommand.CommandText =
					TextHelpers.DecodeBase64Unicode("WwBkAGIAbwBdAC4AWwB1AHMAcABfAFMAZQBsAGUAYwB0AFMAZQBjAHUAcgBpAHQAeQBVAHMAZQByAHMAQQBsAGwAXQA=");
				__sqlCommand.CommandType = CommandType.StoredProcedure;
				SqlParameter __sqlParameter;
				__sqlParameter = __sqlCommand.Parameters.Add(TextHelpers.DecodeBase64Unicode("QABSAEUAVABVAFIATgBfAFYAQQBMAFUARQA="), SqlDbType.Int);
				__sqlParameter.Direction = ParameterDirection.ReturnValue;

				__sqlConnection.Open();
				// Without CloseConnection the connection stays open after the reader closes, and
				// the outer finally closes it.
				SqlDataReader __dataReader = __sqlCommand.ExecuteReader();
				try
				{
					while (__dataReader.Read())
					{
						usp_SelectSecurityUsersAllRow __row = new usp_SelectSecurityUsersAllRow(__dataReader);
						__rowCollection.Add(__row);
					}
				}
				finally
				{
					// The reader is closed before the return parameter is read; SqlClient sets
					// output and return values only once the results have been fully read and
					// closed.
					if (!__dataReader.IsClosed) 
					{
						__dataReader.Close();
						// RecordsAffected is read after Close so it includes every statement in
						// the batch. For a plain SELECT it is usually -1, not the number of rows
						// loaded.
						_recordsAffected = __dataReader.RecordsAffected;
					}
				}

				if (__sqlParameter.Value != null && __sqlParameter.Value != DBNull.Value)
				{
					_returnValue = (int)__sqlParameter.Value;
				}
			}
			finally
			{
			    if (__sqlConnection.State == ConnectionState.Open) 
	                __sqlConnection.Close();
				__sqlConnection.Dispose();
				__sqlCommand.Dispose();
			}

			return __rowCollection;
		}

		#endregion // Instance Methods

		#region Static Methods

		/// <summary>
		/// Executes the stored procedure and returns a <see cref="SqlDataReader"/> instance.
		/// </summary>
		/// <param name="connectionString">The connection string.</param>
		/// <remarks>
		/// The returned <see cref="SqlDataReader"/> instance is configured to automatically
		/// close the <see cref="SqlConnection"/> when the <see cref="SqlDataReader.Close"/> method is called.
		/// </remarks>
		/// <returns>A <see cref="SqlDataReader"/> instance containing the results returned by the stored procedure.</returns>
		public static SqlDataReader ExecuteReader(
			string connectionString)
		{
			usp_SelectSecurityUsersAll procedure = new usp_SelectSecurityUsersAll();
			procedure.ConnectionString = connectionString;
			// Only the instance's reader is returned: ReturnValue and RecordsAffected are lost
			// with this temporary instance.
			SqlDataReader __sqlDataReader = procedure.ExecuteReader();
			
			return __sqlDataReader;
		}
		/// <summary>
		/// Executes the stored procedure, returing the results in a <see cref="DataSet"/>.
		/// </summary>
		/// <param name="connectionString">The database connection string.</param>
		/// <returns>A <see cref="DataSet"/> instance containing the results returned by the stored procedure.</returns>
		public static DataSet ExecuteDataSet(
			string connectionString)
		{
			usp_SelectSecurityUsersAll proc = new usp_SelectSecurityUsersAll();
			proc.ConnectionString = connectionString;
			// Static shortcut: the return value and row count stay on the discarded instance, so
			// use an instance when they are needed.
			DataSet __dataSet = proc.ExecuteDataSet();
			
			return __dataSet;
		}
		/// <summary>
		/// Executes the stored procedure and loads the results into a <see cref="usp_SelectSecurityUsersAllRowCollection"/>.
		/// </summary>
		/// <param name="connectionString">The database connection string.</param>
		/// <returns>A <see cref="usp_SelectSecurityUsersAllRowCollection"/> instance containing the results of the stored procedure.</returns>
		public static usp_SelectSecurityUsersAllRowCollection Execute(
			string connectionString)
		{
			usp_SelectSecurityUsersAll procedure = new usp_SelectSecurityUsersAll();
			procedure.ConnectionString = connectionString;
			// The collection is the only result kept; use an instance to read the return value.
			usp_SelectSecurityUsersAllRowCollection rowCollection = procedure.Execute();
			
			return rowCollection;
		}

		#endregion // Static Methods
	}
}
