using System;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using Mono.Data.Sqlite;

namespace Bellatec.TA.DataHelper
{
	/// <summary>
	/// Runs the data layer's text SQL against the TA database. The Access file TA.mdb (Jet) is
	/// replaced by the SQLite file TA.db in the folder of the registry value Database of the TA key;
	/// when the file is missing it is created from TA.sql in the program's folder. Right and Len, which
	/// the Jet SQL uses, are supplied as SQLite functions.
	/// </summary>
	public sealed class OleDbHelper
	{
		private const string TA_REG_KEY = @"SOFTWARE\Bellatec Inc.\STW\APP_0D\General";
		private const string TA_DB = "TA.db";
		private const string TA_SQL = "TA.sql";

		static OleDbHelper()
		{
			SqliteFunction.RegisterFunction(typeof(RightFunction));
			SqliteFunction.RegisterFunction(typeof(LenFunction));
		}

		private OleDbHelper()
		{
		}

		/// <summary>Fills a DataSet from a SELECT.</summary>
		public static DataSet ExecuteNonQueryDataSet(string commandText)
		{
			using (SqliteConnection cn = OpenConnection())
			using (SqliteDataAdapter da = new SqliteDataAdapter(JetToSqlite(commandText), cn))
			{
				DataSet ds = new DataSet();
				da.Fill(ds);
				// SQLite names a column of a parenthesised join "NAME:1" when the join holds two
				// columns of that name; Jet gives the plain name.
				foreach (DataTable table in ds.Tables)
					foreach (DataColumn column in table.Columns)
					{
						string plain = Regex.Replace(column.ColumnName, @":\d+$", "");
						if (plain != column.ColumnName && !table.Columns.Contains(plain))
							column.ColumnName = plain;
					}
				return ds;
			}
		}

		/// <summary>First column of the first row, or null when there is none.</summary>
		public static object ExecuteScaler(string commandText)
		{
			using (SqliteConnection cn = OpenConnection())
			using (SqliteCommand cmd = new SqliteCommand(JetToSqlite(commandText), cn))
			{
				object result = cmd.ExecuteScalar();
				return result == DBNull.Value ? null : result;
			}
		}

		/// <summary>RIGHT is a keyword in SQLite, so Jet's Right( is called by its quoted name.</summary>
		private static string JetToSqlite(string commandText)
		{
			return Regex.Replace(commandText, @"\bRight\(", "\"Right\"(", RegexOptions.IgnoreCase);
		}

		private static SqliteConnection OpenConnection()
		{
			string folder;
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(TA_REG_KEY))
				folder = Convert.ToString(key.GetValue("Database"));
			string dbFile = Path.Combine(folder, TA_DB);
			string script = null;
			if (!File.Exists(dbFile))
			{
				script = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, TA_SQL));
				Directory.CreateDirectory(folder);
			}
			SqliteConnection cn = new SqliteConnection("Data Source=" + dbFile);
			cn.Open();
			if (script != null)
			{
				using (SqliteCommand cmd = new SqliteCommand(script, cn))
					cmd.ExecuteNonQuery();
			}
			return cn;
		}

		/// <summary>Jet's Right(text, n): the last n characters.</summary>
		[SqliteFunction(Name = "Right", Arguments = 2, FuncType = FunctionType.Scalar)]
		private class RightFunction : SqliteFunction
		{
			public override object Invoke(object[] args)
			{
				if (args[0] == null || args[0] == DBNull.Value) return null;
				string s = args[0].ToString();
				int n = Math.Max(0, Math.Min(s.Length, Convert.ToInt32(args[1])));
				return s.Substring(s.Length - n);
			}
		}

		/// <summary>Jet's Len(text): the number of characters.</summary>
		[SqliteFunction(Name = "Len", Arguments = 1, FuncType = FunctionType.Scalar)]
		private class LenFunction : SqliteFunction
		{
			public override object Invoke(object[] args)
			{
				if (args[0] == null || args[0] == DBNull.Value) return null;
				return args[0].ToString().Length;
			}
		}
	}
}
