using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace MinoLix.SecureMe.Services.SqlClient
{
	/// <summary>
	/// Common part of the stored procedure wrappers written beside the generated ones: each call
	/// opens its own connection, runs [dbo].[name] as a stored procedure, captures the return code
	/// and closes the connection. Null values are sent as NULL.
	/// </summary>
	public abstract class SqlProcedure
	{
		protected string _connectionString = string.Empty;
		protected int _returnValue;

		protected SqlProcedure(string connectionString)
		{
			_connectionString = connectionString;
		}

		public string ConnectionString
		{
			get { return _connectionString; }
			set { _connectionString = value; }
		}

		public int ReturnValue
		{
			get { return _returnValue; }
		}

		/// <summary>
		/// The procedure's name, e.g. [dbo].[usp_InsertSecurityLog].
		/// </summary>
		protected abstract string ProcedureName { get; }

		/// <summary>
		/// Adds the procedure's parameters after the return value parameter.
		/// </summary>
		protected abstract void AddParameters(SqlParameterCollection parameters);

		/// <summary>
		/// Reads output parameters back once the call has run.
		/// </summary>
		protected virtual void ReadOutputs(SqlParameterCollection parameters)
		{
		}

		protected static void Input(SqlParameterCollection parameters, string name, SqlDbType type, int size, INullable value)
		{
			SqlParameter param = parameters.Add(name, type);
			if (size > 0)
				param.Size = size;
			param.Value = value.IsNull ? (object)DBNull.Value : value;
		}

		protected static void Output(SqlParameterCollection parameters, string name, SqlDbType type)
		{
			parameters.Add(name, type).Direction = ParameterDirection.Output;
		}

		/// <summary>
		/// Runs the procedure. With readRow, each result row is handed to it; without, it runs as a
		/// non-query.
		/// </summary>
		protected void Run(Action<SqlDataReader> readRow)
		{
			using (SqlConnection connection = new SqlConnection(ConnectionString))
			using (SqlCommand command = new SqlCommand(ProcedureName, connection))
			{
				command.CommandType = CommandType.StoredProcedure;
				SqlParameter returnValue = command.Parameters.Add("@ReturnValue", SqlDbType.Int);
				returnValue.Direction = ParameterDirection.ReturnValue;
				AddParameters(command.Parameters);

				connection.Open();
				if (readRow == null)
				{
					command.ExecuteNonQuery();
				}
				else
				{
					using (SqlDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
							readRow(reader);
					}
				}
				if (returnValue.Value != null && !(returnValue.Value is DBNull))
					_returnValue = (int)returnValue.Value;
				ReadOutputs(command.Parameters);
			}
		}
	}
}
