/*
 * Records one diagnostic code: a CID and FMI wrapped in description objects, status and count
 * values, a security level, two timestamps, an activation time and a list of event histogram
 * entries. Instances are built from raw values or copied deeply through Copy(IDiagnosticCodesV1).
 * Their histogram list can also be replaced from XML through CEventHistogramDataV1's parser. All
 * constructors, Copy and the setters here leave m_Histograms non-null, so callers can enumerate
 * HistogramData without a null check.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.VersionedData
{
    [Serializable()]
    public class CDiagnosticCodesV1 : IDiagnosticCodesV1, VersionedDataInterfaceV1<IDiagnosticCodesV1>
    {
        private ICIDDescriptionsV1 m_CID;
        private IFMIDescriptionsV1 m_FMI;
        private int m_Status;
        private int m_Count;
        private int m_First;
        private int m_Last;
        private SECURITYLEVEL m_SecurityLevel;
        private DateTime m_RTCFirst;
        private DateTime m_RTCSecond;
        private int m_ActivationTime;
        private List<IEventHistogramDataV1> m_Histograms;

        #region Public Methods
        public CDiagnosticCodesV1()
        {
            // Starts with zeroed CID and FMI placeholders rather than null, so Copy and property
            // readers see real objects. Both timestamps take the local time of construction.
            m_CID = new CCIDDescriptionsV1(0, 0, string.Empty);
            m_FMI = new CFMIDescriptionsV1(0, 0, string.Empty);
            m_Status = 0;
            m_Count = 0;
            m_First = 0;
            m_Last = 0;
            m_SecurityLevel = default(SECURITYLEVEL);
            m_RTCFirst = System.DateTime.Now;
            m_RTCSecond = System.DateTime.Now;
            m_ActivationTime = 0;
            m_Histograms = new List<IEventHistogramDataV1>();
        }

        public CDiagnosticCodesV1(int CID, byte FMI, int Status, int Count, int First, int Last, SECURITYLEVEL SecurityLevel, DateTime RTCFirst, DateTime RTCSecond, int ActivationTime, List<IEventHistogramDataV1> Histograms)
        {
            // The raw CID and FMI are wrapped with AftermarketID 0 and an empty description; a
            // caller wanting those must set CID or FMI afterwards.
            m_CID = new CCIDDescriptionsV1(0, CID, string.Empty);
            m_FMI = new CFMIDescriptionsV1(0, FMI, string.Empty);
            m_Status = Status;
            m_Count = Count;
            m_First = First;
            m_Last = Last;
            m_SecurityLevel = SecurityLevel;
            m_RTCFirst = RTCFirst;
            m_RTCSecond = RTCSecond;
            m_ActivationTime = ActivationTime;

            // A null list becomes an empty one. Otherwise the caller's list is kept by reference,
            // not copied, so later changes the caller makes to it show here.
            if (Histograms == null)
            {
                m_Histograms = new List<IEventHistogramDataV1>();
            }
            else
            {
                m_Histograms = Histograms;
            }
        }

        public CDiagnosticCodesV1(CDiagnosticCodesV1 ToCopy)
        {
            // The cast picks the Copy(IDiagnosticCodesV1) overload, which performs the deep copy.
            this.Copy((IDiagnosticCodesV1)ToCopy);
        }
        #endregion //Public Methods

        #region VersionedDataInterfaceV1<IDiagnosticCodesV1> Members

        #region Copy
        public void Copy(out IDiagnosticCodesV1 ToCopy)
        {
            ToCopy = new CDiagnosticCodesV1(this);
        }
        public void Copy(IDiagnosticCodesV1 ToCopy)
        {
            // Both null checks run before any field is written, so these two failures leave this
            // object unchanged. A null HistogramData instead throws NullReferenceException after
            // the scalar fields are already overwritten.
            if (ToCopy.CID == null)
                throw new ArgumentNullException("CDiagnosticCodesV1 ToCopy.CID");
            if (ToCopy.FMI == null)
                throw new ArgumentNullException("CDiagnosticCodesV1 ToCopy.FMI");

            // Delegates to each nested object's own Copy(out ...), so the new CID and FMI are
            // whatever those implementations return. For CCIDDescriptionsV1 that is a fresh
            // instance not shared with the source.
            ToCopy.CID.Copy(out m_CID);
            ToCopy.FMI.Copy(out m_FMI);
            m_Status = ToCopy.Status;
            m_Count = ToCopy.Count;
            m_First = ToCopy.First;
            m_Last = ToCopy.Last;
            m_SecurityLevel = ToCopy.SecurityLevel;
            m_RTCFirst = ToCopy.RTCFirst;
            m_RTCSecond = ToCopy.RTCSecond;
            m_ActivationTime = ToCopy.ActivationTime;

            // Builds a new list rather than sharing the source's. Null entries are skipped, so a
            // source of [h1, null, h2] yields two copied entries, and the capacity of three is
            // only a size hint.
            m_Histograms = new List<IEventHistogramDataV1>(ToCopy.HistogramData.Count);
            IEventHistogramDataV1 EventHistogram;
            foreach (IEventHistogramDataV1 histogram in ToCopy.HistogramData)
            {
                if (histogram != null)
                {
                    histogram.Copy(out EventHistogram);
                    m_Histograms.Add(EventHistogram);
                }
            }
        }
        #endregion //Copy

        #endregion VersionedDataInterfaceV1<IDiagnosticCodesV1> Members        

        #region IDiagnosticCodesV1 Members

        public ICIDDescriptionsV1 CID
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

        public IFMIDescriptionsV1 FMI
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

        public int Status
        {
            get
            {
                return m_Status;
            }
            set
            {
                m_Status = value;
            }
        }

        public int Count
        {
            get
            {
                return m_Count;
            }
            set
            {
                m_Count = value;
            }
        }

        public int First
        {
            get
            {
                return m_First;
            }
            set
            {
                m_First = value;
            }
        }

        public int Last
        {
            get
            {
                return m_Last;
            }
            set
            {
                m_Last = value;
            }
        }

        public SECURITYLEVEL SecurityLevel
        {
            get
            {
                return m_SecurityLevel;
            }
            set
            {
                m_SecurityLevel = value;
            }
        }

        public DateTime RTCFirst
        {
            get
            {
                return m_RTCFirst;
            }
            set
            {
                m_RTCFirst = value;
            }
        }

        public DateTime RTCSecond
        {
            get
            {
                return m_RTCSecond;
            }
            set
            {
                m_RTCSecond = value;
            }
        }

        public int ActivationTime
        {
            get
            {
                return m_ActivationTime;
            }
            set
            {
                m_ActivationTime = value;
            }
        }

        public List<IEventHistogramDataV1> HistogramData
        {
            get
            {
                return m_Histograms;
            }
            set
            {
                // A null value is replaced with an empty list. A non-null list is stored by
                // reference, so the caller and this object then share it.
                if (value != null)
                {
                    m_Histograms = value;
                }
                else
                {
                    m_Histograms = new List<IEventHistogramDataV1>();
                }
            }
        }

        public bool TrySetHistogramData(string XMLData)
        {
            // Parses into a local list and assigns only on success, so bad or incomplete XML
            // leaves the current histograms in place. For example, a Data element missing its
            // Range returns false and keeps the old list.
            List<IEventHistogramDataV1> Histograms;
            bool bSuccess = CEventHistogramDataV1.TransformXMLToHistogramData(XMLData, out Histograms);
            if (bSuccess)
            {
                m_Histograms = Histograms;
            }

            return bSuccess;            
        }
        #endregion
    }
}
