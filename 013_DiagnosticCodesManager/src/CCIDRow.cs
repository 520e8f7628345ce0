using System;

namespace DiagnosticCodesManager
{
    /// <summary>
    /// Class for handling rows in the CID grid view on the CID/FMI tab
    /// </summary>
    internal class CCIDRow
    {
        /// <summary>
        /// Instance of CID object
        /// </summary>
        private ECMPlugin.Views.Interfaces.ICIDDescriptionsV1 m_CID;

        /// <summary>
        /// Constructors
        /// </summary>
        /// <param name="CID">CID object to wrap</param>
        public CCIDRow(ECMPlugin.Views.Interfaces.ICIDDescriptionsV1 CID) { m_CID = CID; }
        /// <summary>
        /// Constructor that creates a wrapped CID object
        /// </summary>
        /// <param name="AftermarketID">Aftermarket ID</param>
        /// <param name="CID">CID number</param>
        /// <param name="CIDDescription">CID description text</param>
        public CCIDRow(short AftermarketID, int CID, string CIDDescription) { m_CID = Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.IObjectFactoryV1, CDiagnosticCodesPlugin>.ManagedObject.CreateObject<ECMPlugin.Views.Interfaces.ICIDDescriptionsV1, short, int, string>(AftermarketID, CID, CIDDescription); }

        /// <summary>
        /// String that is displayed in the DataGridView
        /// </summary>
        public string DisplayString
        {
            // The label is rebuilt from the wrapped object on every read, so edits made through
            // the setters below show up the next time the grid asks for it.
            get
            {
                string retVal = m_CID.CIDDescription;

                // A CID of int.MaxValue is the "none" value and is shown as its description alone,
                // with no number prefix.
                if (m_CID.CID != int.MaxValue)
                {
                    // Number first, then text: CID 42 with "Fuel pressure" gives "(42) Fuel
                    // pressure"; a negative CID such as -5 gives "(-5) Fuel pressure".
                    retVal = String.Format("({1:d}) {0}", m_CID.CIDDescription, m_CID.CID);
                }

                return retVal;
            }
        }

        /// <summary>
        /// CID property
        /// </summary>
        public int CID
        {
            // Each property reads and writes straight through to the wrapped object, so this row
            // holds no copy of the values.
            get => m_CID.CID;
            set => m_CID.CID = value;
        }

        /// <summary>
        /// Aftermarket ID property
        /// </summary>
        public short AftermarketID
        {
            get => m_CID.AftermarketID;
            set => m_CID.AftermarketID = value;
        }

        /// <summary>
        /// CID description property
        /// </summary>
        public string CIDDescription
        {
            get => m_CID.CIDDescription;
            set => m_CID.CIDDescription = value;
        }
    }
}
