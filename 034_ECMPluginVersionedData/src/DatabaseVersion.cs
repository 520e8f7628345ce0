/*
 * Holds a two-part version number as two short values, V1 and V2; the constructor sets both to 0,
 * which is also what the fields would hold without it.
 */
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    class DatabaseVersion
    {
        #region Constructor

        public DatabaseVersion()
        {
            m_V1 = 0;
            m_V2 = 0;
        }

        #endregion

        #region Properties and Members

        private short m_V1;
        public short V1
        {
            get { return m_V1; }
            set { m_V1 = value; }
        }

        private short m_V2;
        public short V2
        {
            get { return m_V2; }
            set { m_V2 = value; }
        }

        #endregion
    }
}
