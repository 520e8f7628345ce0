/*
 * Wraps an IDiagnosticCodesV1 object behind the same interface and forwards plain properties,
 * TrySetHistogramData and both Copy overloads to it. The constructor and the Copy that takes an
 * argument both unwrap any adapter they receive through ConvertAdapterViewToSourceView, so the
 * wrapped object only ever sees the underlying data. Histogram entries are the one exception to
 * plain forwarding. They cross in both directions as
 * CAdapterEventHistogramDataInterfaceV1InterfaceToV1Interface instances held in fresh lists.
 */
using System;
using System.Collections.Generic;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter()]
    public class CAdapterDiagnosticCodesInterfaceV1InterfaceToV1Interface :
                IDiagnosticCodesV1,
                VersionedDataInterfaceV1<IDiagnosticCodesV1>
    {
        #region member data
        /// <summary>
        /// Holds the wrapped object, already unwrapped by the constructor; null if the constructor
        /// got null.
        /// </summary>
        private IDiagnosticCodesV1 m_DiagnosticCodesInterface;
        #endregion member data

        public CAdapterDiagnosticCodesInterfaceV1InterfaceToV1Interface(IDiagnosticCodesV1 DiagnosticCodesInterface)
        {
            m_DiagnosticCodesInterface = ConvertAdapterViewToSourceView(DiagnosticCodesInterface);
        }

        /// <summary>
        /// Casts the wrapped object to VersionedDataInterfaceV1, which throws InvalidCastException
        /// if it does not implement it. The out value is whatever the wrapped object produces,
        /// handed back without an adapter around it.
        /// </summary>
        public void Copy(out IDiagnosticCodesV1 ToCopy)
        {
            ((VersionedDataInterfaceV1<IDiagnosticCodesV1>)m_DiagnosticCodesInterface).Copy(out ToCopy);
        }

        /// <summary>
        /// Unwraps the argument first, so the wrapped object's Copy receives the underlying data
        /// rather than an adapter of this class.
        /// </summary>
        public void Copy(IDiagnosticCodesV1 ToCopy)
        {
            ((VersionedDataInterfaceV1<IDiagnosticCodesV1>)m_DiagnosticCodesInterface).Copy(ConvertAdapterViewToSourceView(ToCopy));
        }

        public ICIDDescriptionsV1 CID
        {
            get { return m_DiagnosticCodesInterface.CID; }
            set { m_DiagnosticCodesInterface.CID = value; }
        }

        public IFMIDescriptionsV1 FMI
        {
            get { return m_DiagnosticCodesInterface.FMI; }
            set { m_DiagnosticCodesInterface.FMI = value; }
        }

        public int Status
        {
            get { return m_DiagnosticCodesInterface.Status; }
            set { m_DiagnosticCodesInterface.Status = value; }
        }

        public int Count
        {
            get { return m_DiagnosticCodesInterface.Count; }
            set { m_DiagnosticCodesInterface.Count = value; }
        }

        public int First
        {
            get { return m_DiagnosticCodesInterface.First; }
            set { m_DiagnosticCodesInterface.First = value; }
        }

        public int Last
        {
            get { return m_DiagnosticCodesInterface.Last; }
            set { m_DiagnosticCodesInterface.Last = value; }
        }

        public SECURITYLEVEL SecurityLevel
        {
            get { return m_DiagnosticCodesInterface.SecurityLevel; }
            set { m_DiagnosticCodesInterface.SecurityLevel = value; }
        }

        public DateTime RTCFirst
        {
            get { return m_DiagnosticCodesInterface.RTCFirst; }
            set { m_DiagnosticCodesInterface.RTCFirst = value; }
        }

        public DateTime RTCSecond
        {
            get { return m_DiagnosticCodesInterface.RTCSecond; }
            set { m_DiagnosticCodesInterface.RTCSecond = value; }
        }

        public int ActivationTime
        {
            get { return m_DiagnosticCodesInterface.ActivationTime; }
            set { m_DiagnosticCodesInterface.ActivationTime = value; }
        }

        public List<IEventHistogramDataV1> HistogramData
        {
            get
            {
                // A null source list stays null and is not turned into an empty list.
                if (m_DiagnosticCodesInterface.HistogramData == null)
                {
                    return null; //<- Return null
                }
                // Builds a new list on every read, sized to the source count. Adding or removing
                // items in the returned list leaves the source list untouched, but setting Range
                // or Occurrence on an item writes through to the source entry.
                List<IEventHistogramDataV1> RealHistograms = new List<IEventHistogramDataV1>(m_DiagnosticCodesInterface.HistogramData.Count);
                foreach (IEventHistogramDataV1 curHisto in m_DiagnosticCodesInterface.HistogramData)
                {
                    RealHistograms.Add(new CAdapterEventHistogramDataInterfaceV1InterfaceToV1Interface(curHisto));
                }
                return RealHistograms;
            }
            set 
            {
                // Null clears the source list rather than storing an empty one.
                if (value == null)
                {
                    m_DiagnosticCodesInterface.HistogramData = null;
                    return; //<- EXIT POINT!!!
                }

                // Replaces the source list with a new one, so the caller's list is never stored.
                // An empty value leaves the source with an empty list.
                m_DiagnosticCodesInterface.HistogramData = new List<IEventHistogramDataV1>();
                foreach (IEventHistogramDataV1 curHisto in value)
                {
                    // The histogram adapter constructor unwraps its argument. For example, reading
                    // two entries and setting that list back stores two new adapters, each
                    // directly around the original entry, never an adapter around an adapter.
                    m_DiagnosticCodesInterface.HistogramData.Add(new CAdapterEventHistogramDataInterfaceV1InterfaceToV1Interface(curHisto));
                }
            }
        }

        public bool TrySetHistogramData(string XMLData)
        {
            return m_DiagnosticCodesInterface.TrySetHistogramData(XMLData);
        }

        /// <summary>
        /// Returns the inner object of an adapter of this class, or the argument itself; null stays
        /// null.
        /// </summary>
        internal static IDiagnosticCodesV1 ConvertAdapterViewToSourceView(IDiagnosticCodesV1 DiagnosticCodesInterface)
        {
            CAdapterDiagnosticCodesInterfaceV1InterfaceToV1Interface AdapterDiagnosticCodes = DiagnosticCodesInterface as CAdapterDiagnosticCodesInterfaceV1InterfaceToV1Interface;
            IDiagnosticCodesV1 SourceDiagnosticCodes = DiagnosticCodesInterface;
            if (AdapterDiagnosticCodes != null)
            {
                SourceDiagnosticCodes = AdapterDiagnosticCodes.m_DiagnosticCodesInterface;
            }
            return SourceDiagnosticCodes;
        }
    }

}
