/*
 * Runs the J1939 flash session as a state that replaces CJ1939NormalMode once a status write asks
 * for flash mode. On Start it broadcasts a DM13 message, answers with its status and waits for a
 * change of PID 0xFFFFFFFD, which moves it into FileMode. Flash control (PID 0xF001) and flash
 * data (PID 0xF002) messages then walk a shared offset forward, one block of the announced length
 * at a time. A checksum status write starts a timed processing phase, after which status reads
 * return the stored checksum. Terminate or Abort hand control back to a new normal mode state.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Common.States;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using Common;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;

namespace FlashManager
{
    public class CJ1939FlashMode : CJ1939NormalMode
    {
        /// <summary>
        /// Timer ID used only for the file-processing phase; any other ID that expires is passed to
        /// the base state.
        /// </summary>
        private const int FILEPROCESSINGTIMER = 68;
        private const int FILEPROCESSINGTIMEOUT = 1000;
        private const ulong HARDWAREIDPID = 0xFFFFFFFD;

        /// <summary>
        /// The 10000 timeout goes to the base state; CanProcessMessage resets that kill timer on
        /// each accepted message, so the state is killed only after traffic stops.
        /// </summary>
        public CJ1939FlashMode(IStateManager StateManager, IDataLinkMessageV1 MessageToProcess)
            :
            base(StateManager, 10000)
        {
            m_MessageToProcess = MessageToProcess;
            // The protected base constructor does not load quick-program handlers, so this state
            // loads its own, including the 0xF001 and 0xF002 handlers below.
            LoadQuickProgramStates();
        }

        public override bool Start()
        {
            SendSleepMessage(m_MessageToProcess);
            // m_FlashMode still holds its initializer InFlashMode here, so the first reply is
            // status OK with mode InFlashMode, encoded as 0x0001.
            ProcessStatusReadMessage(m_MessageToProcess, m_MessageToProcess.PIDData.PIDData);

            // The first change of this PID moves the session into FileMode; End unregisters in
            // case that change never arrives.
            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.RegisterForPIDChange(HARDWAREIDPID, PIDChanged);

            // Offset zero marks the start of a file: FlashControlMessage then accepts only a zero
            // offset.
            m_DataLength = 0;
            m_CurrentOffset = 0;
            m_FlashMode = J1939FlashCurrentMode.InFlashMode;

            return base.Start();
        }

        public override void End()
        {
            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.UnRegisterForPIDChange(HARDWAREIDPID, PIDChanged);
            base.End();
        }

        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool bReturn = false;

            bReturn = base.CanProcessMessage(MessageToProcess);

            if (bReturn)
            {
                ResetKillTimer();
            }

            return bReturn;
        }        

        /// <summary>
        /// Reports Busy while the processing timer runs and Checksum with the stored checksum once
        /// it has fired; in any other mode the status is OK with the current mode.
        /// </summary>
        protected override CState ProcessStatusReadMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 Data)
        {
            CState cReturn = this;

            J1939FLASHCOMMANDS Status = J1939FLASHCOMMANDS.OK;
            IByteDataV1 AdditionalData = null;

            if (FlashMode == J1939FlashCurrentMode.FileProcessing)
            {
                Status = J1939FLASHCOMMANDS.Busy;
            }
            else if (FlashMode == J1939FlashCurrentMode.FileDone)
            {
                Status = J1939FLASHCOMMANDS.Checksum;
                // SendStatusMessage appends only the first four bytes, and only if m_CheckSum
                // holds at least four.
                AdditionalData = m_CheckSum;
            }

            SendStatusMessage(MessageToProcess, Data, Status, FlashMode, AdditionalData);

            return cReturn;
        }

        protected override CState ProcessStatusWriteMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 Status, IByteDataV1 AdditionalData)
        {
            CState cReturn = this;
            J1939FLASHCOMMANDS Command;
            J1939FlashCurrentMode Mode;
            bool bProcessed = false;

            ObtainStatusFromMessage(Status, out Command, out Mode);

            // A checksum write, for example status bytes 0x00 0x23 (Checksum, FileDone), stores
            // the checksum, replies Busy/FileProcessing and starts the processing timer; FileDone
            // is set only when that timer fires.
            if (Command == J1939FLASHCOMMANDS.Checksum && Mode == J1939FlashCurrentMode.FileDone)
            {
                m_FlashMode = J1939FlashCurrentMode.FileProcessing;
                AdditionalData.Copy(out m_CheckSum);
                SendStatusMessage(MessageToProcess, MessageToProcess.PIDData.PIDData, J1939FLASHCOMMANDS.Busy, FlashMode);
                SetupTimer(FILEPROCESSINGTIMER, FILEPROCESSINGTIMEOUT);

                bProcessed = true;
            }
            else if (Command == J1939FLASHCOMMANDS.Terminate && Mode == J1939FlashCurrentMode.NotInFlashMode)
            {
                SendStatusMessage(MessageToProcess, MessageToProcess.PIDData.PIDData, J1939FLASHCOMMANDS.Terminate, J1939FlashCurrentMode.NotInFlashMode);
                TransitionToNormalMode();
                bProcessed = true;
            }
            else if (Command == J1939FLASHCOMMANDS.Abort)
            {
                // Abort in InFlashMode restarts the file from offset zero without leaving flash
                // mode and sends no reply; Abort with any other mode returns to normal mode.
                if (Mode == J1939FlashCurrentMode.InFlashMode)
                {
                    m_CurrentOffset = 0;
                    m_FlashMode = J1939FlashCurrentMode.InFlashMode;
                }
                else
                {
                    TransitionToNormalMode();
                }

                bProcessed = true;
            }

            if (!bProcessed)
            {
                // Anything not handled here goes to the base, where OK with InFlashMode ends this
                // state and starts a fresh CJ1939FlashMode.
                cReturn = base.ProcessStatusWriteMessage(MessageToProcess, Status, AdditionalData);
            }

            return cReturn;
        }

        protected override void TimeoutElapsed(int TimerID)
        {
            if (TimerID == FILEPROCESSINGTIMER)
            {
                m_FlashMode = J1939FlashCurrentMode.FileDone;
                // The timer is killed so it fires only once per checksum write; the next status
                // read then reports Checksum.
                KillTimer(FILEPROCESSINGTIMER);
            }
            else
            {
                base.TimeoutElapsed(TimerID);
            }
        }

        /// <summary>
        /// Sends a copy of the incoming message rewritten as a DM13 write from source address 0xFF
        /// carrying four fixed bytes; if the copy is not a J1939 message, nothing is sent.
        /// </summary>
        private void SendSleepMessage(IDataLinkMessageV1 MessageToProcess)
        {
            IDataLinkMessageV1 cNewMessage;

            MessageToProcess.Copy(out cNewMessage);
            // Clearing first leaves only the four bytes added below in the outgoing data.
            cNewMessage.PIDData.ClearData();

            IJ1939MessageV1 cJ1939Message = cNewMessage as IJ1939MessageV1;

            if (cJ1939Message != null)
            {
                cJ1939Message.PGN = J1939PGNs.PGN.J1939_PGN_DM13;
                cJ1939Message.CommandCode = J1939CommandCodes.CommandCodes.WRITE_EXTENDED;
                cJ1939Message.SourceAddress = 0xFF;
                cJ1939Message.PIDData.Add(0xFF);
                cJ1939Message.PIDData.Add(0xFF);
                cJ1939Message.PIDData.Add(0xFF);
                cJ1939Message.PIDData.Add(0xF0);

                Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(cJ1939Message);
            }
        }

        private void PIDChanged(object sender, CPIDChangeEventArgsV1 e)
        {
            // Unregistering first makes this handler act once per Start, so later changes of the
            // PID do not reset the mode.
            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.UnRegisterForPIDChange(HARDWAREIDPID, PIDChanged);
            m_FlashMode = J1939FlashCurrentMode.FileMode;

            // Pushes an unrequested status reply so the other side sees mode FileMode; the status
            // is OK because only FileProcessing and FileDone change it.
            ProcessStatusReadMessage(m_MessageToProcess, m_MessageToProcess.PIDData.PIDData);
        }

        /// <summary>
        /// The layout string splits the payload into a 4-byte Offset and a 2-byte DataLength, which
        /// are read by name below.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0xF001 }, "COPY(Offset, 4) COPY(DataLength, 2)")]
        private CState FlashControlMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            CState cReturn = this;

            IByteDataV1 Offset = PIDData["Offset"];
            IByteDataV1 DataLength = PIDData["DataLength"];

            uint NewOffset = Offset.GetDWORD(0);

            // At the start of a file (current offset zero) only offset zero is accepted; once a
            // block has been written, any offset is taken as the next position.
            if (m_CurrentOffset == 0 && NewOffset != 0)
            {
                SendStatusMessage(MessageToProcess, PIDData, J1939FLASHCOMMANDS.InvalidOffset, FlashMode, Offset);
            }
            else
            {
                m_CurrentOffset = NewOffset;
                // The announced length is the exact size FlashDataMessage will require for the
                // next data block.
                m_DataLength = DataLength.GetWORD(0);

                SendStatusMessage(MessageToProcess, PIDData, J1939FLASHCOMMANDS.Proceed, FlashMode, DataLength);
            }

            return cReturn;
        }

        /// <summary>
        /// The payload is a 4-byte Offset followed by the rest of the data as FlashData.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0xF002 }, "COPY(Offset, 4) COPY(FlashData)")]
        private CState FlashDataMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            CState cReturn = this;

            IByteDataV1 Offset = PIDData["Offset"];
            IByteDataV1 FlashData = PIDData["FlashData"];

            uint NewOffset = Offset.GetDWORD(0);

            // A data block must start exactly at the offset set by the last control message or the
            // last completed block.
            if (m_CurrentOffset != NewOffset)
            {
                SendStatusMessage(MessageToProcess, PIDData, J1939FLASHCOMMANDS.InvalidOffset, FlashMode, Offset);
            }
            else if (FlashData.Count > m_DataLength)
            {
                SendStatusMessage(MessageToProcess, PIDData, J1939FLASHCOMMANDS.BadFileData, FlashMode);
            }
            else if (FlashData.Count < m_DataLength)
            {
                SendStatusMessage(MessageToProcess, PIDData, J1939FLASHCOMMANDS.BadFileData, FlashMode);
            }
            else
            {
                // For example, offset 0 with length 256 leaves m_CurrentOffset at 256, and that
                // new offset is sent back in the Complete reply.
                m_CurrentOffset += m_DataLength;

                Offset.Clear();
                // Offset is rebuilt in place so the four-byte reply carries the advanced position.
                Offset.AddRange(CConversions.UInt32ToList(m_CurrentOffset, true));

                SendStatusMessage(MessageToProcess, PIDData, J1939FLASHCOMMANDS.Complete, FlashMode, Offset);
            }

            return cReturn;
        }
        
        private J1939FlashCurrentMode FlashMode
        {
            get
            {
                return m_FlashMode;
            }
        }

        private IDataLinkMessageV1 m_MessageToProcess;
        private uint m_CurrentOffset;
        private ushort m_DataLength;
        private IByteDataV1 m_CheckSum;
        
        /// <summary>
        /// Flash mode shared by the status replies and the message handlers; it changes as the
        /// session moves through FileMode, FileProcessing and FileDone.
        /// </summary>
        private J1939FlashCurrentMode m_FlashMode = J1939FlashCurrentMode.InFlashMode;
    }
}
