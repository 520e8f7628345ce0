// Stand-in for EDBXLib.EdbObjClass, the COM object of the embedded "EDB" database engine that the
// ECM simulator (034 CEDbSimulatorDatabase) reads its .ocd databases through. Only the members the
// simulator calls, over SQLite files through Mono.Data.Sqlite. Statements are passed on as SQLite
// SQL after two changes for the EDB dialect the code sends: "SELECT MAXROWS = -1 ..." loses the
// row limit, and the column name Index is quoted. A SELECT is read into memory under a select ID;
// a result row comes back as one CSV line in which text values read "[text]" and are fetched by
// column name, as the engine does. Errors are thrown as COMException, as from the COM object.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace EDBXLib
{
    public class EdbObjClass
    {
        private class SelectResult
        {
            public List<string> Columns = new List<string>();
            public List<object[]> Rows = new List<object[]>();
        }

        private static int m_NextHandle;

        private readonly Dictionary<int, List<int>> m_Instances = new Dictionary<int, List<int>>();
        private readonly Dictionary<int, SqliteConnection> m_Databases = new Dictionary<int, SqliteConnection>();
        private readonly Dictionary<int, SelectResult> m_Selects = new Dictionary<int, SelectResult>();
        private readonly Dictionary<int, int> m_Tables = new Dictionary<int, int>();

        /// <summary>
        /// 0 after a call that worked; the COMException's error code after one that failed.
        /// </summary>
        public int m_LastError;

        public int CreateInstance()
        {
            int Instance = NewHandle();

            lock (m_Instances)
            {
                m_Instances.Add(Instance, new List<int>());
            }

            m_LastError = 0;
            return Instance;
        }

        public void ShutdownInstance(int Instance)
        {
            List<int> Databases;

            lock (m_Instances)
            {
                if (m_Instances.TryGetValue(Instance, out Databases) == false)
                {
                    Fail("Unknown instance.");
                }

                m_Instances.Remove(Instance);
            }

            foreach (int Database in Databases.ToArray())
            {
                CloseDb(Database);
            }

            m_LastError = 0;
        }

        public void CreateDb(int Instance, string DatabasePath, string Description, string Format, int Flags)
        {
            GetInstance(Instance);

            if (File.Exists(DatabasePath))
            {
                Fail("Database already exists: " + DatabasePath);
            }

            Run(() => SqliteConnection.CreateFile(DatabasePath));
            m_LastError = 0;
        }

        /// <summary>
        /// The open mode, application name and temporary-file folders have no meaning for SQLite.
        /// </summary>
        public void OpenDb(int Instance, string DatabasePath, int Mode, string ApplicationName, string TempPath, string SwapPath, int Flags, out int Database)
        {
            List<int> Databases = GetInstance(Instance);

            if (File.Exists(DatabasePath) == false)
            {
                Fail("Database not found: " + DatabasePath);
            }

            SqliteConnection Connection = new SqliteConnection("Data Source=" + DatabasePath + ";Version=3");
            Run(() => Connection.Open());
            Database = NewHandle();

            lock (m_Instances)
            {
                m_Databases.Add(Database, Connection);
                Databases.Add(Database);
            }

            m_LastError = 0;
        }

        public void CloseDb(int Database)
        {
            SqliteConnection Connection = GetDatabase(Database);

            lock (m_Instances)
            {
                m_Databases.Remove(Database);

                foreach (List<int> Databases in m_Instances.Values)
                {
                    Databases.Remove(Database);
                }
            }

            Connection.Close();
            m_LastError = 0;
        }

        /// <summary>
        /// A SELECT gives a select ID to read its rows from; any other statement gives select ID 0.
        /// </summary>
        public void ExecuteSQL(int Database, string SQL, out int SelectID, out string SQLError)
        {
            SqliteConnection Connection = GetDatabase(Database);
            string Statement = ToSqlite(SQL);
            SelectResult Result = null;

            SelectID = 0;
            SQLError = "";

            try
            {
                using (SqliteCommand Command = new SqliteCommand(Statement, Connection))
                {
                    if (Regex.IsMatch(Statement, @"^\s*SELECT\b", RegexOptions.IgnoreCase))
                    {
                        Result = new SelectResult();

                        using (SqliteDataReader Reader = Command.ExecuteReader())
                        {
                            for (int i = 0; i < Reader.FieldCount; i++)
                            {
                                Result.Columns.Add(Reader.GetName(i));
                            }

                            while (Reader.Read())
                            {
                                object[] Row = new object[Reader.FieldCount];
                                Reader.GetValues(Row);
                                Result.Rows.Add(Row);
                            }
                        }
                    }
                    else
                    {
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqliteException E)
            {
                SQLError = E.Message;
                Fail(E.Message);
            }

            if (Result != null)
            {
                SelectID = NewHandle();

                lock (m_Selects)
                {
                    m_Selects.Add(SelectID, Result);
                }
            }

            m_LastError = 0;
        }

        public void QuerySelectCount(int SelectID, out int RowCount, out int ColumnCount)
        {
            SelectResult Result = GetSelect(SelectID);

            RowCount = Result.Rows.Count;
            ColumnCount = Result.Columns.Count;
            m_LastError = 0;
        }

        public string GetResultsString(int SelectID, int Row, int Flags)
        {
            object[] Values = GetRow(SelectID, Row);
            StringBuilder Line = new StringBuilder();

            for (int i = 0; i < Values.Length; i++)
            {
                if (i > 0)
                {
                    Line.Append(',');
                }

                if (Values[i] is string)
                {
                    Line.Append("[text]");
                }
                else if (Values[i] is double)
                {
                    Line.Append(((double)Values[i]).ToString("R", CultureInfo.InvariantCulture));
                }
                else if ((Values[i] is DBNull) == false)
                {
                    Line.Append(Convert.ToString(Values[i], CultureInfo.InvariantCulture));
                }
            }

            m_LastError = 0;
            return Line.ToString();
        }

        public string GetSelectColumnString(int SelectID, int Row, string ColumnName, int Flags)
        {
            SelectResult Result = GetSelect(SelectID);
            object[] Values = GetRow(SelectID, Row);
            int Column = Result.Columns.FindIndex(Name => string.Equals(Name, ColumnName, StringComparison.OrdinalIgnoreCase));

            if (Column < 0)
            {
                Fail("Column not in select: " + ColumnName);
            }

            m_LastError = 0;
            return Convert.ToString(Values[Column], CultureInfo.InvariantCulture);
        }

        public void FreeSelect(int SelectID)
        {
            lock (m_Selects)
            {
                if (m_Selects.Remove(SelectID) == false)
                {
                    Fail("Unknown select.");
                }
            }

            m_LastError = 0;
        }

        /// <summary>
        /// The definition is the column list, e.g. "V1 dword, V2 dword"; SQLite takes the EDB type names.
        /// </summary>
        public void CreateTable(int Database, string TableName, string Definition, int Flags, out int Table)
        {
            int SelectID;
            string SQLError;

            ExecuteSQL(Database, "CREATE TABLE " + TableName + " (" + Definition + ")", out SelectID, out SQLError);
            Table = GetTableHandle(Database, TableName);
        }

        public int GetTableHandle(int Database, string TableName)
        {
            int SelectID;
            string SQLError;
            int Table = NewHandle();

            ExecuteSQL(Database, "SELECT name FROM sqlite_master WHERE type = 'table' AND name = '" + TableName.Replace("'", "''") + "' COLLATE NOCASE", out SelectID, out SQLError);

            try
            {
                if (GetSelect(SelectID).Rows.Count == 0)
                {
                    Fail("Table not found: " + TableName);
                }
            }
            finally
            {
                FreeSelect(SelectID);
            }

            lock (m_Tables)
            {
                m_Tables.Add(Table, Database);
            }

            return Table;
        }

        /// <summary>
        /// Packing gives back the space of deleted rows: SQLite does that for the whole file.
        /// </summary>
        public void PackTable(int Table, int Flags)
        {
            int Database;
            int SelectID;
            string SQLError;

            lock (m_Tables)
            {
                if (m_Tables.TryGetValue(Table, out Database) == false)
                {
                    Fail("Unknown table handle.");
                }
            }

            ExecuteSQL(Database, "VACUUM", out SelectID, out SQLError);
        }

        /// <summary>
        /// EDB dialect to SQLite, outside quoted literals only.
        /// </summary>
        private static string ToSqlite(string SQL)
        {
            string[] Parts = SQL.Split('\'');

            for (int i = 0; i < Parts.Length; i += 2)
            {
                Parts[i] = Regex.Replace(Parts[i], @"\bMAXROWS\s*=\s*-?\d+", "", RegexOptions.IgnoreCase);
                Parts[i] = Regex.Replace(Parts[i], @"(?<![\w""\[])Index(?![\w""\]])", "\"Index\"");
            }

            return string.Join("'", Parts);
        }

        private static int NewHandle()
        {
            return System.Threading.Interlocked.Increment(ref m_NextHandle);
        }

        private List<int> GetInstance(int Instance)
        {
            lock (m_Instances)
            {
                List<int> Databases;

                if (m_Instances.TryGetValue(Instance, out Databases) == false)
                {
                    Fail("Unknown instance.");
                }

                return Databases;
            }
        }

        private SqliteConnection GetDatabase(int Database)
        {
            lock (m_Instances)
            {
                SqliteConnection Connection;

                if (m_Databases.TryGetValue(Database, out Connection) == false)
                {
                    Fail("Unknown database handle.");
                }

                return Connection;
            }
        }

        private SelectResult GetSelect(int SelectID)
        {
            lock (m_Selects)
            {
                SelectResult Result;

                if (m_Selects.TryGetValue(SelectID, out Result) == false)
                {
                    Fail("Unknown select.");
                }

                return Result;
            }
        }

        private object[] GetRow(int SelectID, int Row)
        {
            SelectResult Result = GetSelect(SelectID);

            if (Row < 0 || Row >= Result.Rows.Count)
            {
                Fail("Row out of range.");
            }

            return Result.Rows[Row];
        }

        private void Run(Action Call)
        {
            try
            {
                Call();
            }
            catch (Exception E) when (!(E is COMException))
            {
                Fail(E.Message);
            }
        }

        private void Fail(string Message)
        {
            COMException E = new COMException(Message, unchecked((int)0x80004005));

            m_LastError = E.ErrorCode;
            throw E;
        }
    }
}
