using System;
using System.Data;
using System.Data.OleDb;

namespace TechnicalAnalysis
{
	/// <summary>
	/// The OleDbHelper class is intended to encapsulate high performance, 
	/// scalable best practices for common uses of OleDbClient.
	/// </summary>
	public sealed class OleDbHelper
	{
		#region Constructors
		
		/// <summary>
		/// To prevent from instantiation
		/// </summary>
		private OleDbHelper()
		{
		}

		#endregion
		
		#region Methods
		
		/// <summary>
		/// This method is used to attach array of OleDbParameters to a OleDbCommand.
		///
		/// This method will assign a value of DbNull to any parameter with a direction of
		/// InputOutput and a value of null.  
		///	
		/// This behavior will prevent default values from being used, but
		/// this will be the less common case than an intended pure output parameter (derived as InputOutput)
		/// where the user provided no input value.
		/// </summary>
		/// <param name="command">The command to which the parameters will be added</param>
		/// <param name="commandParameters">An array of OleDbParameters tho be added to command</param>
		private static void AttachParameters(OleDbCommand command, OleDbParameter[] commandParameters)
		{
			foreach (OleDbParameter p in commandParameters)
			{
				//check for derived output value with no value assigned
				if ((p.Direction == ParameterDirection.InputOutput) && (p.Value == null))
				{
					// An InputOutput parameter left as null is sent as DBNull, so the provider
					// does not treat it as missing.
					p.Value = DBNull.Value;
				}

				command.Parameters.Add(p);
			}
		}
		
		/// <summary>
		/// This method opens (if necessary) and assigns a connection, transaction, command type and parameters 
		/// to the provided command
		/// </summary>
		/// <param name="command">The OleDbCommand to be prepared</param>
		/// <param name="connection">A valid OleDbConnection, on which to execute this command</param>
		/// <param name="transaction">A valid OleDbTransaction, or 'null'</param>
		/// <param name="commandType">The CommandType (stored procedure, text, etc.)</param>
		/// <param name="commandText">The stored procedure name or T-SQL command</param>
		/// <param name="commandParameters">An array of OleDbParameters to be associated with the command or 'null' if no parameters are required</param>
		private static void PrepareCommand(OleDbCommand command, OleDbConnection connection, OleDbTransaction transaction, CommandType commandType, string commandText, OleDbParameter[] commandParameters)
		{
			//if the provided connection is not open, we will open it
			if (connection.State != ConnectionState.Open)
			{
				// A connection that is already open is used as it is, and closing it remains the
				// caller's job.
				connection.Open();
			}

			//associate the connection with the command
			command.Connection = connection;

			//set the command text (stored procedure name or SQL statement)
			command.CommandText = commandText;

			//if we were provided a transaction, assign it
			if (transaction != null)
			{
				command.Transaction = transaction;
			}

			//set the command type
			command.CommandType = commandType;

			//attach the command parameters if they are provided
			if (commandParameters != null)
			{
				AttachParameters(command, commandParameters);
			}

			return;
		}

		/// <summary>
		/// Execute an OleDbCommand (that returns no resultset) against the application database 
		/// using the provided parameters.
		/// </summary>
		/// <remarks>
		/// e.g.:  
		///  int result = ExecuteNonQuery(CommandType.StoredProcedure, "PublishOrders", new OleDbParameter("@prodid", 24));
		/// </remarks>
		/// <param name="commandType">CommandType (stored procedure, text, etc.)</param>
		/// <param name="commandText">Stored procedure name or T-SQL command</param>
		/// <param name="commandParameters">An array of OleDbParamters used to execute the command</param>
		/// <returns>An int representing the number of rows affected by the command</returns>
		public static int ExecuteNonQuery(CommandType commandType, string commandText, params OleDbParameter[] commandParameters)
		{
			//create & open an OleDbConnection, and dispose of it after we are done.
			string strConnectionString = GetConnectionString();
			using (OleDbConnection cn = new OleDbConnection(strConnectionString))
			{
				// The connection is opened here, and the using block closes it even when the
				// command throws.
				cn.Open();

				//call the overload that takes a connection in place of the connection string
				return ExecuteNonQuery(cn, commandType, commandText, commandParameters);
			}
		}
		
		/// <summary>
		/// Execute an OleDbCommand (that returns no resultset) against an existing database connection 
		/// using the provided parameters.
		/// </summary>
		/// <remarks>
		/// e.g.:  
		///  int result = ExecuteNonQuery(conn, CommandType.StoredProcedure, "PublishOrders", new OleDbParameter("@prodid", 24));
		/// </remarks>
		/// <param name="connection">A valid OleDbConnection</param>
		/// <param name="commandType">CommandType (stored procedure, text, etc.)</param>
		/// <param name="commandText">Stored procedure name or T-SQL command</param>
		/// <param name="commandParameters">An array of OleDbParamters used to execute the command</param>
		/// <returns>An int representing the number of rows affected by the command</returns>
		public static int ExecuteNonQuery(OleDbConnection connection, CommandType commandType, string commandText, params OleDbParameter[] commandParameters)
		{
			//create a command and prepare it for execution
			OleDbCommand cmd = new OleDbCommand();
			PrepareCommand(cmd, connection, null, commandType, commandText, commandParameters);
			
			//finally, execute the command.
			int retval = cmd.ExecuteNonQuery();
			
			// detach the OleDbParameters from the command object, so they can be used again.
			cmd.Parameters.Clear();
			return retval;
		}
		
		/// <summary>
		/// Execute an OleDbCommand (that returns no resultset) using an existing OleDb Transaction 
		/// using no parameters.
		/// </summary>
		/// <remarks>
		/// e.g.:  
		///  int result = ExecuteNonQuery(trans, CommandType.StoredProcedure, "PublishOrders");
		/// </remarks>
		/// <param name="transaction">An existing transaction</param>
		/// <param name="commandType">CommandType (stored procedure, text, etc.)</param>
		/// <param name="commandText">Stored procedure name or T-SQL command</param>
		/// <returns>An int representing the number of rows affected by the command</returns>
		public static int ExecuteNonQuery(OleDbTransaction transaction, CommandType commandType, string commandText)
		{
			return ExecuteNonQuery(transaction, commandType, commandText, (OleDbParameter[]) null);
		}
		
		/// <summary>
		/// Execute an OleDbCommand (that returns no resultset) using an existing OleDb Transaction 
		/// using the provided parameters.
		/// </summary>
		/// <remarks>
		/// e.g.:  
		///  int result = ExecuteNonQuery(trans, CommandType.StoredProcedure, "PublishOrders", new OleDbParameter("@prodid", 24));
		/// </remarks>
		/// <param name="transaction">An existing transaction</param>
		/// <param name="commandType">CommandType (stored procedure, text, etc.)</param>
		/// <param name="commandText">Stored procedure name or T-SQL command</param>
		/// <param name="commandParameters">An array of OleDbParamters used to execute the command</param>
		/// <returns>An int representing the number of rows affected by the command</returns>
		public static int ExecuteNonQuery(OleDbTransaction transaction, CommandType commandType, string commandText, params OleDbParameter[] commandParameters)
		{
			//create a command and prepare it for execution
			OleDbCommand cmd = new OleDbCommand();
			// The command runs on the transaction's own connection, so the transaction must still
			// be open.
			PrepareCommand(cmd, transaction.Connection, transaction, commandType, commandText, commandParameters);
			
			//finally, execute the command.
			int retval = cmd.ExecuteNonQuery();
			
			// detach the OleDbParameters from the command object, so they can be used again.
			cmd.Parameters.Clear();
			return retval;
		}

		private static string GetConnectionString()
		{
			// The Jet provider makes this path work only in a 32-bit process. The database file
			// sits in strTADBLoc joined with strTADB.
			return @"Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Mode=Share Deny None;Data Source=" + TACommon.strTADBLoc + System.IO.Path.DirectorySeparatorChar + TACommon.strTADB;
		}
		#endregion
	}
}
