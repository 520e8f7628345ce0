using System;
using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;
using Common.Static.Managers;
using ECMPlugin.Views.Enums;
using UnversionedData;

namespace DiagnosticCodesManager
{
    /// <summary>
    /// This class is used to update records in the GUI
    /// </summary>
    public class CDiagnosticRow
    {
        /// <summary>
        /// Every property below reads and writes through this wrapped code, so a row never holds
        /// its own copy and edits show up on the shared code object.
        /// </summary>
        private IDiagnosticCodesV1 m_DiagnosticCode;

        /// <summary>
        /// Constructor
        /// </summary>
        public CDiagnosticRow()
        {
            m_DiagnosticCode = Manager<IObjectFactoryV1,CDiagnosticCodesPlugin>.ManagedObject.CreateObject<IDiagnosticCodesV1>();
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public CDiagnosticRow(IDiagnosticCodesV1 DiagnosticCode)
        {
            m_DiagnosticCode = DiagnosticCode;
        }

        /// <summary>
        /// Diagnostic Code
        /// </summary>
        public IDiagnosticCodesV1 DiagnosticCode
        {
            get { return m_DiagnosticCode;}
            set { m_DiagnosticCode = value; }
        }

        /// <summary>
        /// CID of the code.
        /// </summary>
        public int CID
        {
            // Dereferences CID and FMI without a null check, so a wrapped code whose CID or FMI
            // object is null throws here.
            get { return m_DiagnosticCode.CID.CID; }
            set { m_DiagnosticCode.CID.CID = value; }
        }

        /// <summary>
        /// FMI of the code.
        /// </summary>
        public byte FMI
        {
            get { return m_DiagnosticCode.FMI.FMI; }
            set { m_DiagnosticCode.FMI.FMI = value; }
        }

        /// <summary>
        /// The status of the code.
        /// </summary>
        public int Status
        {
            get { return m_DiagnosticCode.Status; }
            set { m_DiagnosticCode.Status = value; }
        }

        /// <summary>
        /// Number of times the code as occurred.
        /// </summary>
        public int Count
        {
            get { return m_DiagnosticCode.Count; }
            set { m_DiagnosticCode.Count = value; }
        }

        /// <summary>
        /// First time the code has occurred.
        /// </summary>
        public int First
        {
            get { return m_DiagnosticCode.First; }
            set { m_DiagnosticCode.First = value; }
        }

        /// <summary>
        /// Last time the code has occurred.
        /// </summary>
        public int Last
        {
            get { return m_DiagnosticCode.Last; }
            set { m_DiagnosticCode.Last = value; }
        }

        /// <summary>
        /// Number of hours the message has been seen.
        /// </summary>
        public int ActivationTime
        {
            get { return m_DiagnosticCode.ActivationTime; }
            set { m_DiagnosticCode.ActivationTime = value; }
        }

        /// <summary>
        /// Trainer level this code is activated from.
        /// </summary>
        public SECURITYLEVEL SecurityLevel
        {
            get { return m_DiagnosticCode.SecurityLevel; }
            set { m_DiagnosticCode.SecurityLevel = value; }
        }

        /// <summary>
        /// First RTC
        /// </summary>
        public DateTime RTCFirst
        {
            // RTCFirst and RTCLast map onto the code's RTCFirst and RTCSecond fields.
            get { return m_DiagnosticCode.RTCFirst; }
            set { m_DiagnosticCode.RTCFirst = value; }
        }

        /// <summary>
        /// Last RTC
        /// </summary>
        public DateTime RTCLast
        {
            get { return m_DiagnosticCode.RTCSecond; }
            set { m_DiagnosticCode.RTCSecond = value; }
        }

        /// <summary>
        /// The Status as a J1939StatusCode
        /// </summary>
        public J1939StatusCodes J1939Status
        {
            // J1939Status and CDLATAStatus are two views of the same Status integer, so setting
            // one changes the other too.
            get { return (J1939StatusCodes)m_DiagnosticCode.Status; }
            set { m_DiagnosticCode.Status = (int)value; }
        }

        /// <summary>
        /// The status as a CDLATAStatusCodes
        /// </summary>
        public CDLATAStatusCodes CDLATAStatus
        {
            get { return (CDLATAStatusCodes)m_DiagnosticCode.Status; }
            set { m_DiagnosticCode.Status = (int)value; }
        }

        /// <summary>
        /// Histogram data displayable as a string.
        /// </summary>
        public string HistogramData
        {
            // The factory converts the histogram list to a string on every read and parses the
            // string back to a list on every write, so the text form must round-trip.
            get { return Manager<IObjectFactoryV1, CDiagnosticCodesPlugin>.ManagedObject.CreateObject<string, List<IEventHistogramDataV1>>(m_DiagnosticCode.HistogramData); }
            set { m_DiagnosticCode.HistogramData = Manager<IObjectFactoryV1, CDiagnosticCodesPlugin>.ManagedObject.CreateObject<List<IEventHistogramDataV1>, string>(value); }
        }
    }
}
