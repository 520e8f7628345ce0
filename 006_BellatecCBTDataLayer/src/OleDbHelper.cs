using System;
using System.Data;
using System.IO;
using Mono.Data.Sqlite;

namespace Bellatec.CBT.DataHelper
{
    /// <summary>
    /// Runs the data layer's read-only text SQL against cbt.mdb. The Access file (Jet OLE DB) is an
    /// SQLite file here, reached through Mono.Data.Sqlite; its schema and rows are cbt.sql in the
    /// program's folder. The connection string is "Data Source=&lt;file&gt;".
    /// </summary>
    public static class OleDbHelper
    {
        private const string DataSource = "Data Source=";
        private const string CBTSql = "cbt.sql";

        /// <summary>First column of the first row, or null when there is none. COUNT(*) comes back as Int32, as Jet gave it.</summary>
        public static object ExecuteScaler(string strConnString, string strSQL)
        {
            using (SqliteConnection cn = Open(strConnString))
            using (SqliteCommand cmd = new SqliteCommand(strSQL, cn))
            {
                object result = cmd.ExecuteScalar();
                if (result == DBNull.Value)
                {
                    return null;
                }
                if (result is long && (long)result >= int.MinValue && (long)result <= int.MaxValue)
                {
                    return (int)(long)result;
                }
                return result;
            }
        }

        /// <summary>Reader over the rows; the connection closes with the reader.</summary>
        public static IDataReader ExecuteReader(string strConnString, string strSQL)
        {
            SqliteConnection cn = Open(strConnString);
            SqliteCommand cmd = new SqliteCommand(strSQL, cn);
            return cmd.ExecuteReader(CommandBehavior.CloseConnection);
        }

        /// <summary>
        /// Creates the database file from cbt.sql; false when the script is not there.
        /// </summary>
        public static bool CreateDatabase(string strDBPath)
        {
            string script = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, CBTSql);
            if (!File.Exists(script))
            {
                return false;
            }
            string file = ToLocalPath(strDBPath);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            using (SqliteConnection cn = new SqliteConnection(DataSource + file))
            {
                cn.Open();
                using (SqliteCommand cmd = new SqliteCommand(File.ReadAllText(script), cn))
                {
                    cmd.ExecuteNonQuery();
                }
            }
            return true;
        }

        private static SqliteConnection Open(string strConnString)
        {
            string file = ToLocalPath(strConnString.Substring(strConnString.IndexOf(DataSource) + DataSource.Length));
            SqliteConnection cn = new SqliteConnection(DataSource + file + ";Read Only=True");
            cn.Open();
            return cn;
        }

        // The native SQLite library opens the path itself, so the data layer's "\" separators are
        // turned into this system's.
        private static string ToLocalPath(string strPath)
        {
            return strPath.Replace('\\', Path.DirectorySeparatorChar);
        }
    }
}
