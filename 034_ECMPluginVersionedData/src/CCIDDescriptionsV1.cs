/*
 * Describes one CID as a serializable value object behind ICIDDescriptionsV1: its number, the
 * aftermarket ID it belongs to and a text description. Field copying is centralised in
 * Copy(ICIDDescriptionsV1). That method is reached both from the copy constructor and from
 * Copy(out ...), which is how CDiagnosticCodesV1 duplicates its CID.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    [Serializable()]
    public class CCIDDescriptionsV1 : ICIDDescriptionsV1, VersionedDataInterfaceV1<ICIDDescriptionsV1>
    {
        private short m_AftermarketID;
        private int m_CID;
        private string m_CIDDescription;

        #region Public Methods
        /// <summary>
        /// No range checks are made, so any short, int and string, including null, is stored as
        /// given. CDiagnosticCodesV1 builds placeholders here with AftermarketID 0 and an empty
        /// description.
        /// </summary>
        public CCIDDescriptionsV1(short AftermarketID, int CID, string CIDDescription)
        {
            m_AftermarketID = AftermarketID;
            m_CID = CID;
            m_CIDDescription = CIDDescription;
        }
        #endregion

        #region Constructors
        public CCIDDescriptionsV1(CCIDDescriptionsV1 ToCopy)
        {
            this.Copy(ToCopy);
        }

        #endregion

        #region VersionedDataInterfaceV1<ICIDDescriptionsV1> Members

        #region Copy
        /// <summary>
        /// Creates a fresh object, so a caller holding the result shares no instance with this one.
        /// </summary>
        public void Copy(out ICIDDescriptionsV1 ToCopy)
        {
            ToCopy = new CCIDDescriptionsV1(this);
        }
        public void Copy(ICIDDescriptionsV1 ToCopy)
        {
            m_AftermarketID = ToCopy.AftermarketID;
            m_CID = ToCopy.CID;
            m_CIDDescription = ToCopy.CIDDescription;
        }
        #endregion //Copy   

        #endregion

        #region ICIDDescriptionsV1 Members

        public short AftermarketID
        {
            get
            {
                return m_AftermarketID;
            }
            set
            {
                m_AftermarketID = value;
            }
        }

        public int CID
        {
            get
            {
                return m_CID;
            }
            set
            {
                m_CID = value;
            }
        }

        public string CIDDescription
        {
            get
            {
                return m_CIDDescription;
            }
            set
            {
                m_CIDDescription = value;
            }
        }
        #endregion        
    
    }    
}
