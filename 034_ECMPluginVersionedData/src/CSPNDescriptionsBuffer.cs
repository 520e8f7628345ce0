/*
 * Holds one description row pairing an aftermarket ID and an SPN with its text; each property only
 * reads or writes its backing field, with no checks, and unset values stay zero or null.
 */
using System;

namespace ECMPlugin.VersionedData
{
    class CSPNDescriptionsBuffer
    {     
        // Required by  RunTime Data Mapper
        private Int16 m_AftermarketID;
        public Int16 AftermarketID
        {
            get { return m_AftermarketID; }
            set { m_AftermarketID = value; }
        }

        private Int32 m_SPN;
        public Int32 SPN
        {
            get { return m_SPN; }
            set { m_SPN = value; }
        }

        private string m_SPNDescription;
        public string SPNDescription
        {
            get { return m_SPNDescription; }
            set { m_SPNDescription = value; }
        }
    }
}
