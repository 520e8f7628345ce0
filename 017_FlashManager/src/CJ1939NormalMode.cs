/*
 * Defines the J1939 flash status codes and modes and the idle state that answers flash status
 * messages on PID 0x88. A status read here always reports OK with NotInFlashMode, and a status
 * write of OK with InFlashMode ends this state and starts CJ1939FlashMode with that message.
 * Status words pack a command and a mode into two bytes; FormatStatusMessage and
 * ObtainStatusFromMessage convert between the two forms. SendStatusMessage builds every reply, and
 * the flash mode state uses it as well. Kills and transitions always end in a new state being
 * started, so one of the two states is meant to be running.
 */
using System.Collections.Generic;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using Common.States;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using Common;

namespace FlashManager
{
    /// <summary>
    /// Packed above the 4-bit mode, so codes must fit in 12 bits; 0xD is not defined.
    /// </summary>
    public enum J1939FLASHCOMMANDS : ushort
    {
        OK = 0x0,
        Busy = 0x1,
        Checksum = 0x2,
        BadFileInformation = 0x3,
        ErasureFailure = 0x4,
        FailedProgrammingByte = 0x5,
        InvalidOffset = 0x6,
        Proceed = 0x7,
        Complete = 0x8,
        Terminate = 0x9,
        Abort = 0xA,
        InappropriateToFlash = 0xB,
        BadFileData = 0xC,
        BadChecksum = 0xE,
    }

    /// <summary>
    /// Decoding reads the mode from 4 bits, so values above 0xF cannot be read back.
    /// </summary>
    public enum J1939FlashCurrentMode : byte
    {
        NotInFlashMode = 0x0,
        InFlashMode = 0x1,
        FileMode = 0x2,
        FileDone = 0x3,
        FileProcessing = 0x4,
    }

    public class CJ1939NormalMode : CState
    {
        public CJ1939NormalMode(IStateManager StateManager)
            :
            base(StateManager, -1)
        {
            LoadQuickProgramStates();
        }

        /// <summary>
        /// Unlike the public constructor, this one does not load quick-program handlers, so derived
        /// states must call LoadQuickProgramStates themselves.
        /// </summary>
        protected CJ1939NormalMode(IStateManager StateManager, int Timeout)
            :
            base(StateManager, Timeout)
        {
        }

        public static List<byte> FormatStatusMessage(J1939FLASHCOMMANDS Command, J1939FlashCurrentMode Mode)
        {
            // Command goes in the upper 12 bits and mode in the low 4, e.g. Busy (1) with
            // FileProcessing (4) gives 0x0014.
            List<byte> cReturn = new List<byte>(CConversions.UInt16ToList((ushort)(((ushort)Command) << 4 | (((byte)Mode) & 0xFF)), true));
            return cReturn;
        }

        public static bool ObtainStatusFromMessage(IByteDataV1 Data, out J1939FLASHCOMMANDS Command, out J1939FlashCurrentMode Mode)
        {
            bool bReturn = false;

            Command = J1939FLASHCOMMANDS.OK;
            Mode = J1939FlashCurrentMode.NotInFlashMode;

            if (Data.Count >= 2)
            {
                bReturn = true;
                // Reads Data[0] as the high byte, so bytes 0x00 0x14 give command 1 (Busy) and
                // mode 4 (FileProcessing); fewer than two bytes leave the OK/NotInFlashMode
                // defaults and return false.
                Command = (J1939FLASHCOMMANDS)(ushort)((Data[0] << 4) | (Data[1] >> 4));
                Mode = (J1939FlashCurrentMode)(byte)(Data[1] & 0x0F);
            }

            return bReturn;
        }

        protected override bool CanKillState()
        {
            // Whatever state is killed, a new normal mode state is started in its place, so a
            // stalled flash session falls back to normal mode.
            Manager.StartNewState(new CJ1939NormalMode(Manager));
            return true;
        }

        protected void TransitionToNormalMode()
        {
            // The current state is ended before its replacement is started, and the replacement is
            // built from the same manager.
            Manager.EndState(StateID);
            Manager.StartNewState(new CJ1939NormalMode(Manager));
        }

        protected void TransitionToFlashMode(IDataLinkMessageV1 MessageToProcess)
        {
            Manager.EndState(StateID);
            Manager.StartNewState(new CJ1939FlashMode(Manager, MessageToProcess));
        }

        protected virtual void SendStatusMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 Data, J1939FLASHCOMMANDS Command, J1939FlashCurrentMode Mode)
        {
            SendStatusMessage(MessageToProcess, Data, Command, Mode, null);
        }

        protected virtual void SendStatusMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 Data, J1939FLASHCOMMANDS Command, J1939FlashCurrentMode Mode, IByteDataV1 AdditionalData)
        {
            IDataLinkMessageV1 Copy;

            // The reply is built on a copy of the incoming message; the Data argument is replaced
            // by the copy's data and is not used.
            MessageToProcess.Copy(out Copy);
            Data = Copy.PIDData.PIDData;

            if (Copy.PID != 0x88)
            {
                // Every reply goes out on the flash status PID 0x88, even when answering the
                // 0xF001 or 0xF002 messages.
                Copy.PID = 0x88;
            }

            Data.Clear();
            Data.AddRange(FormatStatusMessage(Command, Mode));

            // Additional data is appended only when it holds at least four bytes, and then only
            // its first four, giving a reply of two or six bytes.
            if (AdditionalData != null && AdditionalData.Count >= 4)
            {
                Data.AddRange(AdditionalData.GetRange(0, 4));
            }

            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(Copy);
        }

        protected virtual CState ProcessStatusReadMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 Data)
        {
            CState cReturn = this;

            SendStatusMessage(MessageToProcess, Data, J1939FLASHCOMMANDS.OK, J1939FlashCurrentMode.NotInFlashMode);

            return cReturn;
        }

        protected virtual CState ProcessStatusWriteMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 Status, IByteDataV1 AdditionalData)
        {
            CState cReturn = this;

            J1939FLASHCOMMANDS Command;
            J1939FlashCurrentMode Mode;

            // Any other command or mode, or a status shorter than two bytes, is ignored and this
            // state is kept.
            if (ObtainStatusFromMessage(Status, out Command, out Mode) && Command == J1939FLASHCOMMANDS.OK && Mode == J1939FlashCurrentMode.InFlashMode)
            {
                TransitionToFlashMode(MessageToProcess);
            }

            return cReturn;
        }

        [PIDDataQuickProgram(new ulong[] { 0x88 }, "COPY(Data)")]
        protected CState FlashStatusMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            CState cReturn = this;

            IByteDataV1 Data = PIDData["Data"];

            if (MessageToProcess.IsReadRequest)
            {
                cReturn = ProcessStatusReadMessage(MessageToProcess, Data);
            }
            else if (MessageToProcess.IsWriteRequest && Data.Count >= 6)
            {
                // The status and additional data are registered as named ranges within Data, at
                // offset 0 length 2 and offset 2 length 4.
                IByteDataV1 Status = Data.AddVariable("Status", 0, 2);
                IByteDataV1 AdditionalData = Data.AddVariable("AdditionalData", 2, 4);
                cReturn = ProcessStatusWriteMessage(MessageToProcess, Status, AdditionalData);
            }

            return cReturn;
        }
    }
}
