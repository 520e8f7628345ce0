using System;
using System.Collections.Generic;

using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    /// <summary>
    /// This adapter class allows any version of a PID Info interface to appear as if it were V1.  Although this is listed
    /// in the Adapter folder, this version will never be versioned because V1 is the initial version.
    /// Do not change this class to make is match a different or a later version.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterPIDInformationV1InterfaceToV1Interface : IPIDInformationV1
    {
        /// <summary>
        /// Never another instance of this adapter; the constructor unwraps it.
        /// </summary>
        IPIDInformationV1 m_PIDInformation;

        public CAdapterPIDInformationV1InterfaceToV1Interface(IPIDInformationV1 PIDInformation)
        {
            m_PIDInformation = ConvertAdapterViewToSourceView(PIDInformation);
        }

        /// <summary>
        /// The copy is the source's own object and is not wrapped.
        /// </summary>
        public void Copy(out IPIDInformationV1 ToCopy)
        {
            m_PIDInformation.Copy(out ToCopy);
        }
        /// <summary>
        /// The argument is passed to the source as it is and is not unwrapped, unlike the copy
        /// methods of the PID adapter.
        /// </summary>
        public void Copy(IPIDInformationV1 ToCopy)
        {
            m_PIDInformation.Copy(ToCopy);
        }

        public PIDInformationTypes PIDType { get { return m_PIDInformation.PIDType; } }
        public bool IsSuccess(){ return m_PIDInformation.IsSuccess(); }
        public List<byte> GetCode() { return m_PIDInformation.GetCode(); }
        public int CodeDataLength { get { return m_PIDInformation.CodeDataLength; } }


         /// <summary>
         /// For an adapter it returns the wrapped object, so no double wrapping happens. Any other
         /// input, including null, is returned unchanged.
         /// </summary>
         internal static IPIDInformationV1 ConvertAdapterViewToSourceView(IPIDInformationV1 PIDInformation)
        {       
            //Don't wrap if the interface is ours.
            CAdapterPIDInformationV1InterfaceToV1Interface Adapter;
            IPIDInformationV1 ConvertedView;

            ConvertedView = PIDInformation;
            if ((Adapter = PIDInformation as CAdapterPIDInformationV1InterfaceToV1Interface) != null)
            {
                ConvertedView = Adapter.m_PIDInformation;
            }

            return ConvertedView;
        }
    }
}
