/*
 * Simulates the ECM side of an ATA flash session, answering messages from source address SNMID and
 * replying as ECMMID. Each handler is chosen by request PID through its PIDDataQuickProgram
 * attribute, and the attribute's pattern names the fields the handler reads from PIDData. The
 * write handlers store the programmer serial, file part number and internal part number in the
 * plugin database, and SendDetectionIDInfo and ExchangeCheckSum read them back. Data packets are
 * tracked by a sequence number and a block number, which ExchangeBankAddress resets and
 * DataTransfer advances. Every reply goes out through SendMessage, which reuses the incoming
 * message object.
 */
using System;
using System.Collections.Generic;

using Common;
using Common.States;
using Common.Logging;
using Common.Static.Managers;

using ECMPlugin.Views;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace FlashManager
{
    public class CATAFlash : CState
    {
        /// <summary>
        /// Source address that requests must come from; CanProcessMessage filters on it.
        /// </summary>
        public static byte SNMID = 0;
        /// <summary>
        /// Source address that SendMessage writes into every reply.
        /// </summary>
        public static byte ECMMID = 1;

        /// <summary>
        /// Next expected packet sequence number, from 0 to 15; it wraps to 0 when a block
        /// completes.
        /// </summary>
        int m_SequenceNumber;
        /// <summary>
        /// Count of completed 16-packet blocks since the last ExchangeBankAddress; RequestToSend
        /// reports it.
        /// </summary>
        int m_BlockNumber;

        /// <summary>
        /// Set after an out-of-sequence packet so that only the first one in a row triggers
        /// RequestToSend. The next in-sequence packet clears it.
        /// </summary>
        bool m_OutOfSequence;

        public CATAFlash(IStateManager StateManager)
            : base(StateManager, -1)
        {
            LoadQuickProgramStates();
        }

        /// <summary>
        /// Only non-proprietary messages from SNMID reach the base check. An accepted message
        /// restarts the kill timer.
        /// </summary>
        override public bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool Return = false;

            if (MessageToProcess.IsProprietary == false &&
               MessageToProcess.SourceAddress == SNMID)
            {
                Return = base.CanProcessMessage(MessageToProcess);
            }

            if (Return)
            {
                ResetKillTimer();
            }

            return Return;
        }

        [PIDDataQuickProgram(new ulong[] { 14 }, "COPY(ToFillOut)", new object[] { })]
        CState SendDetectionIDInfo(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            CState Return = this;
            IByteDataV1 ToFillOut = PIDData["ToFillOut"];
            ToFillOut.Clear();

            IPIDBaseV1 CurrentPID;
            IPIDAttributeV1 Attributes = null;
            byte Byte = 65;

            int length = 0;
            // The programmer serial and the internal part number get fixed lengths of 10 and 12
            // without an attribute lookup.
            ushort[] ExpectedID = { PIDDefinitions.ATA_PID_ECM_PROGRAMMER_SERIAL, PIDDefinitions.ATA_PID_FILE_PART_NUMBER, PIDDefinitions.ATA_PID_INTERNAL_PART_NUMBER, PIDDefinitions.ATA_PID_ECM_SERIAL_NUMBER };
            byte[] NACKValue = { 0x0E, 0x0E, 0x0F, 0x08 };

            // Each ID whose value lookup succeeds is reported. The serial is only appended to
            // ToFillOut and not sent on its own, so it travels in front of the file part number in
            // the 0x0E reply. The internal part number then goes out with 0x0F and the ECM serial
            // with 0x08. An ID whose lookup fails is skipped, and if the serial is missing the
            // 0x0E reply holds the part number alone.
            for (int I = 0; I < ExpectedID.Length; I++)
            {
                if (Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDValue(DATALINK.ATA, ExpectedID[I], out CurrentPID))
                {
                    if (CurrentPID.DefaultData == true &&
                        CurrentPID.DefaultData == true)
                    {
                        // For the serial and the internal part number the || short-circuits, so
                        // GetPIDAttributes is not called and Attributes is read only for the other
                        // IDs.
                        if (ExpectedID[I] == PIDDefinitions.ATA_PID_ECM_PROGRAMMER_SERIAL ||
                            ExpectedID[I] == PIDDefinitions.ATA_PID_INTERNAL_PART_NUMBER ||
                            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDAttributes(DATALINK.ATA, ExpectedID[I], out Attributes))
                        {
                            if(ExpectedID[I] == PIDDefinitions.ATA_PID_ECM_PROGRAMMER_SERIAL)
                            {
                                length = 10;
                            }
                            else if(ExpectedID[I] == PIDDefinitions.ATA_PID_INTERNAL_PART_NUMBER)
                            {
                                length = 0x0C;
                            }
                            else
                            {
                                length = Attributes.MaxDataLength;
                            }

                            CurrentPID.ClearData();

                            // Fills the value with repeating capital letters: a length of 10 gives
                            // ABCDEFGHIJ, and index 26 wraps back to A.
                            for (int J = 0; J < length; J++)
                            {
                                CurrentPID.Add((byte)((J % 26) + Byte));
                            }
                        }
                    }

                    ToFillOut.AddRange(CurrentPID.GetAllData());

                    if (ExpectedID[I] != PIDDefinitions.ATA_PID_ECM_PROGRAMMER_SERIAL)
                    {
                        SendMessage(MessageToProcess, NACKValue[I], PIDData);
                        ToFillOut.Clear();
                    }
                }
            }

            return Return;
        }

        [PIDDataQuickProgram(new ulong[]{0x00, 0x10, 0x20, 0x30, 0x40, 0x50, 0x60, 0x70, 0x80, 0x90, 0xA0, 0xB0, 0xC0, 0xD0, 0xE0, 0xF0,
                            0x04, 0x14, 0x24, 0x34, 0x44, 0x54, 0x64, 0x74, 0x84, 0x94, 0xA4, 0xB4, 0xC4, 0xD4, 0xE4, 0xF4},
                             "COPY(Address, 2) COPY(Data)", new object[] { } )]
        CState DataTransfer(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // The cast binds before the shift, so the sequence number is the high nibble of the
            // PID's low byte; for example, PID 0x34 gives 3. All the PIDs in the attribute have a
            // low nibble of 0 or 4.
            int SequenceNumber = (byte)MessageToProcess.PID >> 4;

            // A mismatch replies with status 0x05 and data byte 0x01, and it leaves both counters
            // unchanged.
            if(SequenceNumber != m_SequenceNumber)
            {
                //Out of sequence
                PIDData.Clear();
                PIDData.Add((byte)0x01);

                SendMessage(MessageToProcess, (byte)0x05, PIDData);

                if(m_OutOfSequence == false)
                {
                    m_OutOfSequence = true;
                    RequestToSend(MessageToProcess, PIDData);
                }
            }
            else
            {
                m_OutOfSequence = false;
                ++m_SequenceNumber;

                // The sixteenth packet (sequence 15) completes a block: the counter wraps, the
                // block count rises and an OK is sent. For example, packets 0 to 15 of block 0
                // leave m_BlockNumber at 1 and m_SequenceNumber at 0.
                if(SequenceNumber == 0x0F)
                {
                    m_SequenceNumber = 0;
                    ++m_BlockNumber;

                    RespondWithOK(MessageToProcess, PIDData);
                }
            }

            return this;
        }

        /// <summary>
        /// Sends a status 0x04 reply carrying the block number as two bytes followed by the
        /// expected sequence number.
        /// </summary>
        void RequestToSend(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            PIDData.Clear();
            PIDData.AddRange(CConversions.UInt16ToList((ushort)m_BlockNumber, true));
            PIDData.Add((byte)m_SequenceNumber);

            SendMessage(MessageToProcess, (byte)0x04, PIDData);
        }

        /// <summary>
        /// This is the shared OK reply, a single data byte 0xAA with status 0x00. It answers PIDs
        /// 0x07, 0x01, 0x06 and 0x0C directly and follows each write handler.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0x07, 0x01, 0x06, 0x0C },
                 "", new object[] {} )]
        CState RespondWithOK(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            PIDData.Clear();
            PIDData.Add((byte)0xAA);

            SendMessage(MessageToProcess, (byte)0x00, PIDData);

            return this;
        }

        /// <summary>
        /// PID 0x08 carries a 10-byte service tool serial followed by the file part number. Both
        /// are stored so that SendDetectionIDInfo can report them back.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0x08 }, 
                            "COPY(ServiceToolSN, 10) COPY(FilePartNo)", new object[] { } )]
        CState WriteSerialAndFlashFilePN(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            IByteDataV1 SerialNumber = PIDData["ServiceToolSN"];
            IByteDataV1 FilePartNo = PIDData["FilePartNo"];

            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.SetPIDValue(DATALINK.ATA, PIDDefinitions.ATA_PID_ECM_PROGRAMMER_SERIAL, SerialNumber, false);
            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.SetPIDValue(DATALINK.ATA, PIDDefinitions.ATA_PID_FILE_PART_NUMBER, FilePartNo, false);

            RespondWithOK(MessageToProcess, PIDData);

            return this;
        }

        /// <summary>
        /// Stores the internal file ID; ExchangeCheckSum later reads its bytes 5 and 6, and
        /// SendDetectionIDInfo reports it.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0x09 }, 
                             "COPY(InternalFileID)", new object[] { } )]
        CState WriteInternalFileID(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            IByteDataV1 InternalFileID = PIDData["InternalFileID"];

            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.SetPIDValue(DATALINK.ATA, PIDDefinitions.ATA_PID_INTERNAL_PART_NUMBER, InternalFileID, false);

            RespondWithOK(MessageToProcess, PIDData);

            return this;
        }

        /// <summary>
        /// Resets the packet counters, so the next DataTransfer must start at sequence 0 of block
        /// 0.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0x05 }, 
                             "COPY(BankNumber)", new object[] { } )]
        CState ExchangeBankAddress(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            m_BlockNumber = 0;
            m_SequenceNumber = 0;

            RespondWithOK(MessageToProcess, PIDData);

            return this;
        }

        [PIDDataQuickProgram(new ulong[] { 0x0D, 0x0B }, 
                             "COPY(FlashSide)", new object[] { } )]
        CState ExchangeCheckSum(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            IByteDataV1 FlashSide = PIDData["FlashSide"];
            FlashSide.Clear();

            IByteDataV1 FileIDCode;
            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDValue(DATALINK.ATA, PIDDefinitions.ATA_PID_INTERNAL_PART_NUMBER, out FileIDCode);

            // Bytes 5 and 6 of the internal part number form the flash side. A shorter value
            // leaves FlashSide empty in the 0x06 reply.
            if (FileIDCode.Count >= 7)
            {
                FlashSide.Add(FileIDCode[5]);
                FlashSide.Add(FileIDCode[6]);
            }

            SendMessage(MessageToProcess, (byte)0x06, PIDData); 

            return this;
        }

        void SendMessage(IDataLinkMessageV1 MessageToProcess, byte Status, IByteDataV1 PIDData)
        { 
            // Rewrites the source address and PID of the incoming message in place, then sends
            // that same object back through the host.
            MessageToProcess.SourceAddress = ECMMID;
            MessageToProcess.PID = Status;

            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(MessageToProcess);
        }
    }
}
