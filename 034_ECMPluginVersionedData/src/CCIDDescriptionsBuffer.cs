/*
 * Holds one description row pairing an aftermarket ID and a CID with its text; each property only
 * reads or writes its backing field, with no checks, and unset values stay zero or null.
 */
using System;

namespace ECMPlugin.VersionedData
{
    class CCIDDescriptionsBuffer
    {     
        // Required by  RunTime Data Mapper
        private Int16 m_AftermarketID;
        public Int16 AftermarketID
        {
            get { return m_AftermarketID; }
            set { m_AftermarketID = value; }
        }

        private Int32 m_CID;
        public Int32 CID
        {
            get { return m_CID; }
            set { m_CID = value; }
        }

        private string m_CIDDescription;
        public string CIDDescription
        {
            get { return m_CIDDescription; }
            set { m_CIDDescription = value; }
        }
    }
}
