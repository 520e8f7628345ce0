/*
 * Wraps an IPIDDescriptionV1 object and passes PIDTag and Description reads and writes through to
 * it. The constructor unwraps any adapter of this class it receives, so the wrapped field never
 * holds another such adapter.
 */
using ECMPlugin.Views.Interfaces;
using System;
namespace ECMPlugin.Adapters {
    [Serializable]
    [Adapter]
    public class CAdapterPIDDescriptionV1InterfaceToV1Interface : IPIDDescriptionV1 {
        private IPIDDescriptionV1 m_PIDDescription;
        
        public CAdapterPIDDescriptionV1InterfaceToV1Interface(IPIDDescriptionV1 PIDDescription) {
            m_PIDDescription = ConvertAdapterViewToSourceView(PIDDescription);
        }

        public uint PIDTag {
            get {
                return m_PIDDescription.PIDTag;
            }
            set {
                m_PIDDescription.PIDTag = value;
            }
        }
        
        public string Description {
            get {
                return m_PIDDescription.Description;
            }
            set {
                m_PIDDescription.Description = value;
            }
        }
        
        internal static IPIDDescriptionV1 ConvertAdapterViewToSourceView(IPIDDescriptionV1 PIDDescription) {
            // The as-cast yields null for any other type, so non-adapter input and null itself
            // fall through and are returned as given. Only an instance of this class or a subclass
            // is replaced by its wrapped object.
            CAdapterPIDDescriptionV1InterfaceToV1Interface Result = PIDDescription as CAdapterPIDDescriptionV1InterfaceToV1Interface;
            IPIDDescriptionV1 PIDDescriptionResult = PIDDescription;
            if ((Result != null)) {
                PIDDescriptionResult = Result.m_PIDDescription;
            }
            return PIDDescriptionResult;
        }
    }
}
