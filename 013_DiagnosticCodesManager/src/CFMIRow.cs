using System;

using Common.Static.Managers;

namespace DiagnosticCodesManager
{
    /// <summary>
    /// Class for handling rows in the FMI grid view on the CID/FMI tab
    /// </summary>
    internal class CFMIRow
    {
        /// <summary>
        /// Instance of FMI object
        /// </summary>
        private ECMPlugin.Views.Interfaces.IFMIDescriptionsV1 m_FMI;

        /// <summary>
        /// Constructors
        /// </summary>
        /// <param name="FMI">FMI object to wrap</param>
        public CFMIRow(ECMPlugin.Views.Interfaces.IFMIDescriptionsV1 FMI) { m_FMI = FMI; }
        /// <summary>
        /// Constructor that creates a wrapped FMI object
        /// </summary>
        /// <param name="AftermarketID">Aftermarket ID</param>
        /// <param name="FMI">FMI number</param>
        /// <param name="FMIDescription">FMI description text</param>
        public CFMIRow(short AftermarketID, byte FMI, string FMIDescription) { m_FMI = Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.IObjectFactoryV1, CDiagnosticCodesPlugin>.ManagedObject.CreateObject<ECMPlugin.Views.Interfaces.IFMIDescriptionsV1, short, byte, string>(AftermarketID, FMI, FMIDescription); }

        /// <summary>
        /// String that is displayed in the DataGridView
        /// </summary>
        public string DisplayString
        {
            // The label is rebuilt from the wrapped object on every read, so edits made through
            // the setters below show up the next time the grid asks for it.
            get
            {
                string retVal = m_FMI.FMIDescription;

                // An FMI of 255 (byte.MaxValue) is the "none" value and is shown as its
                // description alone, with no number prefix.
                if (m_FMI.FMI != byte.MaxValue)
                {
                    // Number first, then text: FMI 3 with "Voltage high" gives "(3) Voltage high".
                    // The byte always prints as 0 to 254 here.
                    retVal = String.Format("({1:d}) {0}", m_FMI.FMIDescription, m_FMI.FMI);
                }

                return retVal;
            }
        }

        /// <summary>
        /// Aftermarket ID property
        /// </summary>
        public short AftermarketID
        {
            // Each property reads and writes straight through to the wrapped object, so this row
            // holds no copy of the values.
            get => m_FMI.AftermarketID;
            set => m_FMI.AftermarketID = value;
        }

        /// <summary>
        /// FMI property
        /// </summary>
        public byte FMI
        {
            get => m_FMI.FMI;
            set => m_FMI.FMI = value;
        }

        /// <summary>
        /// FMI description property
        /// </summary>
        public string FMIDescription
        {
            get => m_FMI.FMIDescription;
            set => m_FMI.FMIDescription = value;
        }
    }
}
