/*
 * Wraps an ICIDDescriptionsV1 object behind the same interface and forwards every property read
 * and write to it, so edits made through the adapter land on the wrapped object. The constructor
 * and the Copy overload that takes an input both unwrap an adapter of this class first. Because of
 * this, the private field never holds another instance of this adapter.
 */
using System;
using ECMPlugin.Views.Interfaces;
namespace ECMPlugin.Adapters {
    [Serializable]
    [Adapter]
    public class CAdapterCIDDescriptionsV1InterfaceToV1Interface : ICIDDescriptionsV1, VersionedDataInterfaceV1<ICIDDescriptionsV1> {
        private ICIDDescriptionsV1 m_CIDDescriptions;
        
        public CAdapterCIDDescriptionsV1InterfaceToV1Interface(ICIDDescriptionsV1 CIDDescriptions) {
            m_CIDDescriptions = ConvertAdapterViewToSourceView(CIDDescriptions);
        }
        
        /// <summary>
        /// The wrapped object must implement VersionedDataInterfaceV1&lt;ICIDDescriptionsV1&gt;, or
        /// the cast throws InvalidCastException. The copy it produces is handed back as is, not
        /// wrapped in an adapter.
        /// </summary>
        public void Copy(out ICIDDescriptionsV1 ToCopy) {
            ((VersionedDataInterfaceV1<ICIDDescriptionsV1>)m_CIDDescriptions).Copy(out ToCopy);
        }
        
        /// <summary>
        /// The argument is unwrapped first, so the wrapped object receives the underlying source
        /// rather than another adapter.
        /// </summary>
        public void Copy(ICIDDescriptionsV1 ToCopy) {
            ((VersionedDataInterfaceV1<ICIDDescriptionsV1>)m_CIDDescriptions).Copy(ConvertAdapterViewToSourceView(ToCopy));
        }
        
        public short AftermarketID {
            get {
                return m_CIDDescriptions.AftermarketID;
            }
            set {
                m_CIDDescriptions.AftermarketID = value;
            }
        }
        
        public int CID {
            get {
                return m_CIDDescriptions.CID;
            }
            set {
                m_CIDDescriptions.CID = value;
            }
        }
        
        public string CIDDescription {
            get {
                return m_CIDDescriptions.CIDDescription;
            }
            set {
                m_CIDDescriptions.CIDDescription = value;
            }
        }
        
        internal static ICIDDescriptionsV1 ConvertAdapterViewToSourceView(ICIDDescriptionsV1 CIDDescriptions) {
            CAdapterCIDDescriptionsV1InterfaceToV1Interface Result = CIDDescriptions as CAdapterCIDDescriptionsV1InterfaceToV1Interface;
            ICIDDescriptionsV1 CIDDescriptionsResult = CIDDescriptions;
            if ((Result != null)) {
                CIDDescriptionsResult = Result.m_CIDDescriptions;
            }
            return CIDDescriptionsResult;
        }
    }
}
