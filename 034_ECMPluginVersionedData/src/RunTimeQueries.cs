/*
 * Pairs a query name with its SQL text; both are plain strings, stored as given and null until
 * set.
 */
namespace ECMPlugin.VersionedData
{
    public class RunTimeQueries
    {     
        // Required by  RunTime Data Mapper
        private string m_Name;
        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }

        private string m_SQL;
        public string SQL
        {
            get { return m_SQL; }
            set { m_SQL = value; }
        }
    }
}
