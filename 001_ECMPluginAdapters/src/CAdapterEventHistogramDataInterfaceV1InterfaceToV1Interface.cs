/*
 * Wraps an IEventHistogramDataV1 entry behind the same interface, forwarding both properties and
 * both Copy overloads to it. This is the adapter that the diagnostic codes adapter puts around
 * each histogram entry. The constructor unwraps any adapter of this class it receives through
 * ConvertAdapterViewToSourceView. Wrapping the same entry repeatedly therefore still leaves
 * exactly one adapter layer.
 */
using System;

using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter()]
    public class CAdapterEventHistogramDataInterfaceV1InterfaceToV1Interface :
                IEventHistogramDataV1,
                VersionedDataInterfaceV1<IEventHistogramDataV1>
    {
        #region member data
        private IEventHistogramDataV1 m_EventHistogramInterface;
        #endregion member data

        public CAdapterEventHistogramDataInterfaceV1InterfaceToV1Interface(IEventHistogramDataV1 EventHistogramInterface)
        {
            m_EventHistogramInterface = ConvertAdapterViewToSourceView(EventHistogramInterface);
        }

        /// <summary>
        /// The cast throws InvalidCastException if the wrapped entry does not implement
        /// VersionedDataInterfaceV1. The result comes back unwrapped.
        /// </summary>
        public void Copy(out IEventHistogramDataV1 ToCopy)
        {
            ((VersionedDataInterfaceV1<IEventHistogramDataV1>)m_EventHistogramInterface).Copy(out ToCopy);
        }

        /// <summary>
        /// Unwraps the argument so the wrapped entry copies from the underlying data.
        /// </summary>
        public void Copy(IEventHistogramDataV1 ToCopy)
        {
            ((VersionedDataInterfaceV1<IEventHistogramDataV1>)m_EventHistogramInterface).Copy(ConvertAdapterViewToSourceView(ToCopy));
        }

        public ushort Range
        {
            get { return m_EventHistogramInterface.Range; }
            set { m_EventHistogramInterface.Range = value; }
        }

        public byte Occurrence
        {
            get { return m_EventHistogramInterface.Occurrence; }
            set { m_EventHistogramInterface.Occurrence = value; }
        }

        /// <summary>
        /// Returns the inner entry of an adapter of this class, or the argument itself; null stays
        /// null.
        /// </summary>
        internal static IEventHistogramDataV1 ConvertAdapterViewToSourceView(IEventHistogramDataV1 EventHistogramInterface)
        {
            CAdapterEventHistogramDataInterfaceV1InterfaceToV1Interface AdapterEventHistogram = EventHistogramInterface as CAdapterEventHistogramDataInterfaceV1InterfaceToV1Interface;
            IEventHistogramDataV1 SourceEventHistogram = EventHistogramInterface;
            if (AdapterEventHistogram != null)
            {
                SourceEventHistogram = AdapterEventHistogram.m_EventHistogramInterface;
            }
            return SourceEventHistogram;
        }
    }
}
