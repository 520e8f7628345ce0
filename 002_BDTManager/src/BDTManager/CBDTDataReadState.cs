/*
 * Sends the files picked by a connection request as a series of numbered packets. The constructor
 * cuts m_BDTFiles into m_Messages with MaxDataLength bytes per packet. Start arms a one-second
 * timer, and each time it fires a request to send is issued and the timer is armed again, until
 * clear to send arrives. The ClearToSend handler then stops the repeats and sends the requested
 * range of packets. Pause moves the state's kill timeout further out, EndOfMessage ends the state
 * through the manager, and End stops the repeat timer.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Common.States;
using Common;
using Common.Static.Managers;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using UnversionedData.BDT;

namespace BDTManager
{
    public class CBDTDataReadState : CBDTCDLATABase
    {
        /// <summary>
        /// Timer ID 0; the switch in TimeoutElapsed matches on it.
        /// </summary>
        private const byte m_CLEARTOSENDTIMER = 0;

        /// <summary>
        /// One byte list per packet, where the list index is the packet number that is sent before
        /// its bytes.
        /// </summary>
        private List<List<byte>> m_Messages;

        private IDataLinkMessageV1 m_MessageToProcess;

        public CBDTDataReadState(DATALINK DataLink, BindingList<CBDTFileParser> FilesToSend, IDataLinkMessageV1 MessageToProcess, IStateManager Manager)
            : base(DataLink, Manager, FilesToSend, 3000)
        {
            m_MessageToProcess = MessageToProcess;
            BuildMessageList(m_BDTFiles, MaxDataLength, out m_Messages);
        }

        public override bool Start()
        {
            SetupTimer(m_CLEARTOSENDTIMER, 1000);
            return base.Start();
        }

        public override void End()
        {
            KillTimer(m_CLEARTOSENDTIMER);
            base.End();
        }

        #region PIDData Quick Programs

        /// <summary>
        /// Ends data transfer.
        /// </summary>
        /// <param name="MessageToProcess"></param>
        /// <param name="PIDData"></param>
        /// <returns></returns>
        [PIDDataQuickProgram(new ulong[] { 0x92, 0xFE43 }, "COPY(ByteCount, 1) {0:X2} COPY(Status)", (byte)(TransferCommand.EndOfMessage))]
        protected CState EndOfMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            return Manager.EndState(StateID);
        }

        /// <summary>
        /// Pause for a given ammount of time.
        /// </summary>
        /// <param name="MessageToProcess"></param>
        /// <param name="PIDData"></param>
        /// <returns></returns>
        [PIDDataQuickProgram(new ulong[] { 0x92, 0xFE43 }, "COPY(ByteCount, 1) {0:X2} COPY(SecondsToPause, 2)", (byte)(TransferCommand.Pause))]
        protected CState Pause(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            IByteDataV1 ucSecondsToPause = PIDData["SecondsToPause"];
            // The word is scaled by 0.1 and then by 1000, so a value of 50 gives 5000 ms.
            long pause = (long)(ucSecondsToPause.GetWORD(0) * 0.1 * 1000.0);//read the uint16 and convert to MS
            this.ResetKillTimer(pause);
            return this;
        }

        /// <summary>
        /// Send data.
        /// </summary>
        /// <param name="MessageToProcess"></param>
        /// <param name="PIDData"></param>
        /// <returns></returns>
        [PIDDataQuickProgram(new ulong[] { 0x92, 0xFE43 }, "COPY(ByteCount, 1) {0:X2} COPY(MessageCount, 1) COPY(MessageIndex, 3)", (byte)(TransferCommand.ClearToSend))]
        protected CState ClearToSend(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // Clear to send ends the request to send repeats, and the reset keeps the state from
            // timing out while packets go out.
            KillTimer(m_CLEARTOSENDTIMER);
            ResetKillTimer();
            IByteDataV1 ucMessageCount = PIDData["MessageCount"];
            IByteDataV1 ucMessageIndex = PIDData["MessageIndex"];

            // MessageCount is turned into an end index: index 4 with count 3 sends packets 4, 5
            // and 6. The loop also stops at m_Messages.Count, so a range that runs past the last
            // packet is cut short without any error.
            int MessageIndex = (int)(ucMessageIndex.GetDWORD(0));
            int MessageCount = (int)(ucMessageCount.GetDWORD(0)) + MessageIndex;

            MessageToProcess.PID = BDTDataPid;
            for (int iIdx = MessageIndex; ((iIdx < MessageCount) && (iIdx < m_Messages.Count)); iIdx++)
            {
                // PIDData is cleared and refilled for each packet, and the message is sent once
                // per pass.
                PIDData.Clear();
                // Message index has the index of the start of the message
                PIDData.AddRange(CConversions.UInt64ToList((UInt64)iIdx, false, 3));
                PIDData.AddRange(m_Messages[iIdx]);

                Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);
            }

            return this;
        }
        #endregion

        #region Timer Functions
        protected override void TimeoutElapsed(int TimerID)
        {
            KillTimer(TimerID);
            switch (TimerID)
            {
                // The timer is killed on entry and re-armed here, so the request to send is
                // repeated until clear to send arrives or the state times out.
                case m_CLEARTOSENDTIMER:
                    {
                        SendRequestToSend();
                        SetupTimer(m_CLEARTOSENDTIMER, 1000);
                        break;
                    }
            }
        }
        #endregion

        #region Private Functions
        /// <summary>
        /// Tells the connection to send a certain number of packets, with index and # of bytes
        /// </summary>
        private void SendRequestToSend()
        {
            // The request announces every packet, not a range: for packets of 24, 24 and 5 bytes
            // it sends a count of 3 and a byte total of 53.
            int NumberOfPackets = m_Messages.Count;
            int NumberOfBytes = 0;

            // This reuses the message handed over by the connection state and switches it to the
            // link's command ID.
            m_MessageToProcess.PID = BDTCommandPid;
            IByteDataV1 PIDData = m_MessageToProcess.PIDData.PIDData;
            PIDData.Clear();

            for(int i=0; i<NumberOfPackets; i++)
            {
                NumberOfBytes += m_Messages[i].Count;
            }

            PIDData.Add((byte)TransferCommand.RequestToSend);
            PIDData.AddRange(CConversions.UInt64ToList((ulong)NumberOfPackets, false, 3));
            PIDData.AddRange(CConversions.UInt64ToList((ulong)NumberOfBytes, false, 3));
            PIDData.Add(10);//result code

            Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(m_MessageToProcess);
        }
        #endregion
    }
}
