/*
 * Stores one record pairing an aftermarket ID and an FMI byte with a description string, exposed
 * through IFMIDescriptionsV1 and marked serializable. Copying runs in one chain: the out overload
 * of Copy calls the copy constructor, which fills the fields through the interface overload of
 * Copy.
 */
using System;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    [Serializable]
    public class CFMIDescriptionsV1 : IFMIDescriptionsV1, VersionedDataInterfaceV1<IFMIDescriptionsV1>
    {
        public CFMIDescriptionsV1(Int16 AftermarketID, byte FMI, string FMIDescription)
        {
            m_AftermarketID = AftermarketID;
            m_FMI = FMI;
            m_FMIDescription = FMIDescription;
        }

        /// <summary>
        /// Reads every field from ToCopy, so a null argument throws a NullReferenceException.
        /// </summary>
        public CFMIDescriptionsV1(CFMIDescriptionsV1 ToCopy)
        {
            Copy(ToCopy);
        }

        public void Copy(out IFMIDescriptionsV1 ToCopy)
        {
            ToCopy = new CFMIDescriptionsV1(this);
        }

        /// <summary>
        /// Overwrites all three fields; the description string reference is shared with the source,
        /// which is harmless because .NET strings are immutable.
        /// </summary>
        public void Copy(IFMIDescriptionsV1 ToCopy)
        {
            m_AftermarketID = ToCopy.AftermarketID;
            m_FMI = ToCopy.FMI;
            m_FMIDescription = ToCopy.FMIDescription;
        }

        public Int16 AftermarketID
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

        public byte FMI
        {
            get
            {
                return m_FMI;
            }
            set
            {
                m_FMI = value;
            }
        }

        public string FMIDescription
        {
            get
            {
                return m_FMIDescription;
            }
            set
            {
                m_FMIDescription = value;
            }
        }

        #region Data

        private Int16 m_AftermarketID;
        private byte m_FMI;
        private string m_FMIDescription;

        #endregion
    } // class
} // namespace
