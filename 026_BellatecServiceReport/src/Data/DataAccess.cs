using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.IO;
using Mono.Data.Sqlite;

namespace Bellatec.ServiceReport.Data
{
	/// <summary>
	/// Data access layer of the business objects: one select query, its table, and the inserts,
	/// updates and deletes built from it. The Access database ServiceReport.mdb is replaced by a
	/// SQLite file under the same name, created from ServiceReport.sql when it is missing.
	/// </summary>
	public class DataAccess
	{
		private const string SCHEMA_SCRIPT = "ServiceReport.sql";
		// Out of the ambient transaction (see ConnectionString).
		private const string NOT_ENLISTED = ";Enlist=false";

		private readonly string mDBPath;
		private readonly string mKeyColumn;
		private readonly SqliteDataAdapter mAdapter;
		private readonly DataTable mDataTable = new DataTable();

		public DataAccess(string dbPath, string selectSql, string keyCol)
		{
			mDBPath = dbPath;
			mAdapter = new SqliteDataAdapter(selectSql, ConnectionString(dbPath));
			mAdapter.FillSchema(mDataTable, SchemaType.Source);
			foreach (DataColumn col in mDataTable.Columns)
			{
				// SQLite integers come as long; the sections read them as int.
				if (col.DataType == typeof(long))
				{
					col.DataType = typeof(int);
				}
				if (col.AutoIncrement)
				{
					// New rows count down from -1 so they never meet an ID the database gives.
					col.AutoIncrementSeed = -1;
					col.AutoIncrementStep = -1;
					if (keyCol.Length == 0) keyCol = col.ColumnName;
				}
			}
			mKeyColumn = keyCol;
			SqliteCommandBuilder builder = new SqliteCommandBuilder(mAdapter);
			builder.ConflictOption = ConflictOption.OverwriteChanges;
			mAdapter.RowUpdated += new EventHandler<RowUpdatedEventArgs>(Adapter_RowUpdated);
		}

		public DataTable DataTable
		{
			get { return mDataTable; }
		}

		public void Retrieve()
		{
			mDataTable.Clear();
			mAdapter.Fill(mDataTable);
		}

		public void Update()
		{
			mAdapter.Update(mDataTable);
		}

		public void UpdateRow(int index)
		{
			mAdapter.Update(new DataRow[] { mDataTable.Rows[index] });
		}

		public void UpdateRows(DataRow[] rows)
		{
			mAdapter.Update(rows);
		}

		// A new row takes the ID the database gave it.
		private void Adapter_RowUpdated(object sender, RowUpdatedEventArgs e)
		{
			if (e.StatementType == StatementType.Insert && e.Status == UpdateStatus.Continue
				&& mKeyColumn.Length > 0 && e.Row.Table.Columns.Contains(mKeyColumn))
			{
				using (SqliteCommand cmd = new SqliteCommand("SELECT last_insert_rowid()", (SqliteConnection)e.Command.Connection))
				{
					e.Row[mKeyColumn] = Convert.ToInt32(cmd.ExecuteScalar());
				}
				e.Row.AcceptChanges();
			}
		}

		public bool AddBlobRow(string file, out int id, string table)
		{
			return AddBlobRow(File.ReadAllBytes(file), out id, table);
		}

		public bool AddBlobRow(byte[] data, out int id, string table)
		{
			id = 0;
			using (SqliteConnection con = new SqliteConnection(ConnectionString(mDBPath)))
			{
				con.Open();
				SqliteCommand cmd = new SqliteCommand("INSERT INTO [" + table + "] (BinObject) VALUES (@data)", con);
				cmd.Parameters.AddWithValue("@data", data);
				if (cmd.ExecuteNonQuery() != 1) return false;
				cmd = new SqliteCommand("SELECT last_insert_rowid()", con);
				id = Convert.ToInt32(cmd.ExecuteScalar());
				return true;
			}
		}

		public bool GetBlobRow(string file, int id, string table)
		{
			byte[] data;
			if (!GetBlobRow(out data, id, table)) return false;
			File.WriteAllBytes(file, data);
			return true;
		}

		public bool GetBlobRow(out byte[] data, int id, string table)
		{
			using (SqliteConnection con = new SqliteConnection(ConnectionString(mDBPath)))
			{
				con.Open();
				SqliteCommand cmd = new SqliteCommand("SELECT BinObject FROM [" + table + "] WHERE ID = @id", con);
				cmd.Parameters.AddWithValue("@id", id);
				data = cmd.ExecuteScalar() as byte[];
				return data != null;
			}
		}

		/// <summary>
		/// The SQLite connection string for the database file; an OleDb (Jet) connection string is
		/// taken by its Data Source. As with Jet, opening a missing database does not create it, and
		/// the connection stays out of the ambient transaction that Mono's WCF client (the
		/// integrator's netTcp channel) leaves on the UI thread: enlisted in it, the first
		/// connection would keep its write lock and block every later write.
		/// </summary>
		internal static string ConnectionString(string dbPathOrConnection)
		{
			string path = dbPathOrConnection;
			if (path.IndexOf("Data Source=", StringComparison.OrdinalIgnoreCase) >= 0)
			{
				DbConnectionStringBuilder builder = new DbConnectionStringBuilder();
				builder.ConnectionString = path;
				path = (string)builder["Data Source"];
			}
			return "Data Source=" + path.Replace('\\', '/') + ";FailIfMissing=True" + NOT_ENLISTED;
		}

		/// <summary>
		/// Creates the database file from the schema script shipped beside this assembly (where it
		/// was installed, also when it runs from a shadow copy). It is built under another name and
		/// moved into place once whole, so an interrupted creation leaves no half-made database.
		/// </summary>
		public static void CreateDatabase(string dbPath)
		{
			string script = Path.Combine(Path.GetDirectoryName(new Uri(typeof(DataAccess).Assembly.CodeBase).LocalPath), SCHEMA_SCRIPT);
			string building = dbPath.Replace('\\', '/') + "." + Guid.NewGuid().ToString("N");
			try
			{
				using (SqliteConnection con = new SqliteConnection("Data Source=" + building + NOT_ENLISTED))
				{
					con.Open();
					new SqliteCommand(File.ReadAllText(script), con).ExecuteNonQuery();
				}
				File.Move(building, dbPath);
			}
			finally
			{
				File.Delete(building);
			}
		}
	}

	/// <summary>
	/// Runs one statement with an OleDb (Jet) connection string against the SQLite database;
	/// OleDb parameters are passed on in their order.
	/// </summary>
	public class OleDbHelper
	{
		public static int ExecuteNonQuery(string connectionString, CommandType commandType, string commandText, params OleDbParameter[] commandParameters)
		{
			using (SqliteConnection con = new SqliteConnection(DataAccess.ConnectionString(connectionString)))
			{
				con.Open();
				SqliteCommand cmd = new SqliteCommand(commandText, con);
				cmd.CommandType = commandType;
				foreach (OleDbParameter p in commandParameters)
				{
					cmd.Parameters.Add(new SqliteParameter(null, p.Value));
				}
				return cmd.ExecuteNonQuery();
			}
		}
	}
}
