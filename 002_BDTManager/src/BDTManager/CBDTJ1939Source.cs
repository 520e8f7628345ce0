/*
 * Sending state for one accepted transfer. At construction the selected files are serialized into
 * segments of at most 0x140 (320) bytes, which are then sent on request. A timer set in Start
 * sends the connection initiation, with total size and segment size, on PID 0x8e. A connection
 * response with open status 0x20 is answered with ready-to-send for segment 0. Each clear-to-send
 * then returns the requested segment on PID 0xf00b, or end of file once the number passes the last
 * segment. The end-of-file acknowledgement starts CBDTJ1939FileInformationExchange with the same
 * segments and ends this state.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Common;
using Common.States;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using UnversionedData.BDT;

namespace BDTManager
{
    public class CBDTJ1939Source : CBDTJ1939TransferFlowControl
    {
        public enum SourceFlowControl
        {
            EstablishFileTransferConnection = 0x01,
            ReadytoSend = 0x02,
            EndofFile = 0x03,
            SourcePauseCommand = 0x04,
            RecipientPauseInterlock = 0x05,
            DataTransferStatus = 0x10,
            CiphertextChecksumReport = 0x21,
            CiphertextFileSizeReport = 0x22,
            VerificationResultsRequest = 0x23,
            TerminateFileTransferNormal = 0x30,
            TerminateFileTransferAbort = 0x31
        }

        #region Attributes
        /// <summary>
        /// Timer ID, also used as the case label in TimeoutElapsed.
        /// </summary>
        private const byte m_INITIATECONNECTIONTIMER = 0;
        private const uint m_MAXSEGMENTSIZE = 0x140;

        private List<List<byte>> m_Messages;
        private IDataLinkMessageV1 m_MessageToProcess;
        #endregion Attributes

        #region Construction
        /// <summary>
        /// The timeout of 3000 goes to the base state. m_Messages is built only here, so later
        /// changes to the file list never reach the segments.
        /// </summary>
        public CBDTJ1939Source(IStateManager Manager, BindingList<CBDTFileParser> BDTFiles, IDataLinkMessageV1 MessageToProcess, byte Source, byte Destination, byte FileID)
            : base(Manager, BDTFiles, Source, Destination, FileID, 3000)
        {
            m_MessageToProcess = MessageToProcess;
            BuildMessageList(m_BDTFiles, (int)m_MAXSEGMENTSIZE, out m_Messages);
        }
        #endregion Construction

        #region Methods
        public override bool Start()
        {
            // This timer is the only trigger for SendConnectionInitiation, so the initiation is
            // never sent without it.
            SetupTimer(m_INITIATECONNECTIONTIMER, 1000);
            return base.Start();
        }
        public override void End()
        {
            KillTimer(m_INITIATECONNECTIONTIMER);

            base.End();
        }
        #endregion Methods

        #region Timer Elapses
        protected override void TimeoutElapsed(int TimerID)
        {
            // Every elapsed timer is killed, so the initiation goes out once; any other timer ID
            // is only killed.
            KillTimer(TimerID);

            switch (TimerID)
            {
                case m_INITIATECONNECTIONTIMER:
                    ResetKillTimer();
                    SendConnectionInitiation();
                    break;
                default:
                    break;

            }
        }
        #endregion Timer Elapses

        #region Programs
        [Common.States.PIDDataQuickProgram(new ulong[] { 143 },
            "COPY(SourceNumber, 1) " +
            "COPY(DestinationNumber, 1) " +
            "COPY(FileID, 1) " +
            "{0:X2} " +
            "COPY(ControlOperation, -1) " +
            "COPY(OpenStatus, 2) " +
            "COPY(SegmentSize, 3)",
            (byte)0x01
            )]
        protected CState ProcessConnectionResponse(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            ResetKillTimer();

            // Frames whose three identifying bytes differ from this state's are ignored, although
            // the kill timer has already been reset above.
            if (PIDData["SourceNumber"][0] == m_Source &&
                    PIDData["DestinationNumber"][0] == m_Destination &&
                    PIDData["FileID"][0] == m_FileID)
            {
                IByteDataV1 Status = PIDData["OpenStatus"];
                // Only open status 0x20 goes on to ready-to-send; any other status leaves the
                // state waiting, with no reply.
                if (Status.GetWORD(0) == 0x20)
                {
                    SendReadyToSend(MessageToProcess, PIDData, 0);
                }
            }

            return this;
        }

        [Common.States.PIDDataQuickProgram(new ulong[] { 143 },
            "COPY(SourceNumber, 1) " +
            "COPY(DestinationNumber, 1) " +
            "COPY(FileID, 1) " +
            "{0:X2} " +
            "COPY(ControlOperation, -1) " +
            "COPY(NextSegmentNumber, 3)",
            (byte)0x02
            )]
        protected CState ProcessClearToSend(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            ResetKillTimer();

            if (PIDData["SourceNumber"][0] == m_Source &&
                    PIDData["DestinationNumber"][0] == m_Destination &&
                    PIDData["FileID"][0] == m_FileID)
            {
                IByteDataV1 NextSegNumber = PIDData["NextSegmentNumber"];

                // The number read here indexes m_Messages directly, so 0 means the first segment.
                SendMessage(MessageToProcess, PIDData, (int)NextSegNumber.GetDWORD(0));
            }

            return this;
        }

        [Common.States.PIDDataQuickProgram(new ulong[] { 143 },
            "COPY(SourceNumber, 1) " +
            "COPY(DestinationNumber, 1) " +
            "COPY(FileID, 1) " +
            "{0:X2} " +
            "COPY(EndOfMessage)",
            (byte)0x03
            )]
        protected CState ProcessEOFAck(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            CState retVal=this;

            ResetKillTimer();

            if (PIDData["SourceNumber"][0] == m_Source &&
                    PIDData["DestinationNumber"][0] == m_Destination &&
                    PIDData["FileID"][0] == m_FileID)
            {
                IDataLinkMessageV1 tmp;
                MessageToProcess.Copy(out tmp);
                Manager.StartNewState(new CBDTJ1939FileInformationExchange(Manager, m_Messages, tmp, m_Source, m_Destination, m_FileID));

                // The next state is started before this one ends, and the value EndState returns
                // becomes this handler's result; on a mismatch the handler returns this.
                retVal = Manager.EndState(this.StateID);
            }

            return retVal;
        }

        /// <summary>
        /// The reply puts m_Destination before m_Source, the reverse of the incoming order. A
        /// number within range sends its three-byte number followed by that segment. A larger
        /// number sends end of file (control 0x03) with the last index instead, so with three
        /// segments, request 3 gives index 2. The header guarantees at least one segment, so that
        /// index is never negative.
        /// </summary>
        protected void SendMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData, int NextSegmentNumber)
        {
            PIDData.Clear();
            PIDData.Add(m_Destination);
            PIDData.Add(m_Source);
            PIDData.Add(m_FileID);
            if (NextSegmentNumber >= m_Messages.Count)
            {
                MessageToProcess.PID = 0x8e;
                PIDData.Add(0x03);
                PIDData.AddRange(CConversions.UInt64ToList((ulong)(m_Messages.Count - 1), false, 3));
            }
            else
            {
                MessageToProcess.PID = 0xf00b;

                PIDData.AddRange(CConversions.UInt64ToList((ulong)NextSegmentNumber, false, 3));

                PIDData.AddRange(m_Messages[NextSegmentNumber]);
            }
            Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);
        }

        protected void SendReadyToSend(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData, int NextSegmentNumber)
        {
            PIDData.Clear();
            MessageToProcess.PID = 0x8e;
            PIDData.Add(m_Destination);
            PIDData.Add(m_Source);
            PIDData.Add(m_FileID);
            PIDData.Add(0x02);
            PIDData.AddRange(CConversions.UInt64ToList((ulong)NextSegmentNumber, false, 3));

            Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);
        }

        /// <summary>
        /// Uses the message kept from construction rather than one being handled, because it runs
        /// from the timer. The file size is the sum of all segments, header included: segments of
        /// 320, 320 and 60 give 700.
        /// </summary>
        protected void SendConnectionInitiation()
        {
            int FileSize=0;
            IByteDataV1 PID;

            m_MessageToProcess.PID = 0x8e;
            PID = m_MessageToProcess.PIDData.PIDData;
            PID.Clear();
            PID.Add(m_Destination);
            PID.Add(m_Source);
            PID.Add(m_FileID);

            FileSize = GetFileSize(m_Messages);


            PID.Add(0x01);
            PID.AddRange(CConversions.UInt64ToList((ulong)FileSize, false, 3));
            PID.AddRange(CConversions.UInt64ToList(m_MAXSEGMENTSIZE, false, 3));

            Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(m_MessageToProcess);
        }
        #endregion Programs
    }
}
