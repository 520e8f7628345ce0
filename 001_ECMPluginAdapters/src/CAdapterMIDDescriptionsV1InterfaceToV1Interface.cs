/*
 * Wraps an IMIDDescriptionsV1 object behind the same interface and forwards every property get and
 * set directly to it. The constructor unwraps any adapter of this class it receives through
 * ConvertAdapterViewToSourceView, so adapters never nest.
 */
using System;

using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter()]
    public class CAdapterMIDDescriptionsV1InterfaceToV1Interface :
        IMIDDescriptionsV1
    {
        #region member data
        private IMIDDescriptionsV1 m_MIDDescriptions;
        #endregion member data

        public CAdapterMIDDescriptionsV1InterfaceToV1Interface(IMIDDescriptionsV1 MIDDescriptions)
        {
            m_MIDDescriptions = ConvertAdapterViewToSourceView(MIDDescriptions);
        }

        public int MID
        {
            get { return m_MIDDescriptions.MID; }
            set { m_MIDDescriptions.MID = value; }
        }

        public string MIDDescription
        {
            get { return m_MIDDescriptions.MIDDescription; }
            set { m_MIDDescriptions.MIDDescription = value; }
        }

        /// <summary>
        /// Returns the inner object for an adapter of this class, otherwise the argument itself.
        /// Null yields null, and later property access then throws NullReferenceException.
        /// </summary>
        internal static IMIDDescriptionsV1 ConvertAdapterViewToSourceView(IMIDDescriptionsV1 MIDDescriptions)
        {
            CAdapterMIDDescriptionsV1InterfaceToV1Interface AdapterMIDDescriptions = MIDDescriptions as CAdapterMIDDescriptionsV1InterfaceToV1Interface;
            IMIDDescriptionsV1 SourceMIDDescriptions = MIDDescriptions;
            if (AdapterMIDDescriptions != null)
            {
                SourceMIDDescriptions = AdapterMIDDescriptions.m_MIDDescriptions;
            }
            return SourceMIDDescriptions;
        }
    }
}
