/*
 * Simulates the ECM on the CDL link using two states. CCDLNormalMode waits for a flash-command
 * request carrying the ECM serial number, and on a match it starts CCDLFLashMode with that
 * message. CCDLFLashMode sends sleep messages, replies with destination FLASHMID and answers each
 * flash command until EndFlash ends it. Each command is chosen by the byte after the byte count,
 * through the PIDDataQuickProgram attributes. ID values live in the plugin database, and data
 * packets are counted by a sequence number and a block number, which HighOrderAddress resets and
 * DataDownload advances.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Common;
using Common.States;
using Common.Logging;
using Common.Static.Managers;

using ECMPlugin.Views;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

using UnversionedData.Functions;

namespace FlashManager
{
    public class CCDLNormalMode : CState
    {
        public CCDLNormalMode(IStateManager StateManager)
            : base(StateManager, -1)
        {
            LoadQuickProgramStates();
        }

        /// <summary>
        /// Command 0x11 starts flash mode only if the received serial equals the stored ECM serial;
        /// a mismatch or a failed lookup changes nothing. The new state is started through the
        /// manager, while this method still returns itself.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2} COPY(SerialNumber)", new object[] { (byte)0x11 } )]
        public CState EnterFlashMode(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            IPIDBaseV1 CurrentPID;
            IByteDataV1 Data = PIDData["SerialNumber"];
            CState Return = this;

            if (Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDValue(DATALINK.CDL, PIDDefinitions.CDL_PID_ECM_SERIAL_NUMBER, out CurrentPID))
            {
                if (HelperFunctions.ListCompare(CurrentPID.GetAllData(), Data.GetAllData()))
                {
                    Manager.StartNewState(new CCDLFLashMode(Manager, MessageToProcess));
                }
            }

            return Return;
        }
    }

    public class CCDLFLashMode : CState
    {
        /// <summary>
        /// Destination address that every accepted request must carry; SetFlashMode writes it into
        /// the reply.
        /// </summary>
        public static byte FLASHMID = 254;

        /// <summary>
        /// The request that started flash mode; Start replies to it.
        /// </summary>
        IDataLinkMessageV1 m_MessageToProcess;

        /// <summary>
        /// Expected low nibble of the next DataDownload sequence byte, from 0 to 15.
        /// </summary>
        int m_SequenceNumber;
        /// <summary>
        /// Completed 16-packet blocks since HighOrderAddress. It is sent as one byte, so the
        /// reported value wraps at 256.
        /// </summary>
        int m_BlockNumber;

        public CCDLFLashMode(IStateManager StateManager, IDataLinkMessageV1 MessageToProcess)
            : base(StateManager, 5000)
        {
            m_MessageToProcess = MessageToProcess;
            LoadQuickProgramStates();
        }

        /// <summary>
        /// The sleep messages go out before the OK for command 0x11, and both counters are zeroed
        /// before the base state starts.
        /// </summary>
        public override bool Start()
        { 
            SendSleepMessage(m_MessageToProcess);
            SetFlashMode(m_MessageToProcess, m_MessageToProcess.PIDData.PIDData);

            m_SequenceNumber = 0;
            m_BlockNumber = 0;

            return base.Start();
        }

        override public bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool Return = false;

            ICDLMessageV1 DataMessage = MessageToProcess as ICDLMessageV1;
            // Only CDL messages addressed to FLASHMID with the matching command code reach the
            // base check. An accepted message restarts the kill timer.
            if (DataMessage != null &&
                DataMessage.DestinationAddress == FLASHMID &&
               (int)DataMessage.CommandCode == -65535)
            {
                Return = base.CanProcessMessage(MessageToProcess);
            }

            if (Return)
            {
                ResetKillTimer();
            }

            return Return;
        }

        void SendSleepMessage(IDataLinkMessageV1 MessageToProcess)
        {
            IDataLinkMessageV1 NewMessage;
            // The sleep message is built on the object that Copy returns. Its destination comes
            // from bits 40 to 47 of the device ID, because the shift by 40 is followed by a byte
            // cast.
            MessageToProcess.Copy(out NewMessage);
            NewMessage.SourceAddress = 0x00;
            NewMessage.DestinationAddress = (byte)(Manager<ISettingsV1, CFlashPluginManager>.ManagedObject.DeviceID >> 40);
            NewMessage.PID = PIDDefinitions.CDL_PID_FLASH_SLEEP_MODE;
            NewMessage.PIDData.Add((byte)0x02);
            NewMessage.PIDData.Add((byte)0x05);

            // The same sleep message is sent twice.
            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(NewMessage);
            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(NewMessage);
        }

        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2}", new object[] { (byte)0x01 })]
        CState RespondWithOK(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            PIDData.Clear();

            // Handlers reached through other PIDs, such as SetNewID or Start's stored request,
            // still reply as a flash command response. The PID is switched and the bytes go into
            // the message's own data instead of the passed field.
            if (MessageToProcess.PID != PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE)
            {
                MessageToProcess.PID = PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE;
                PIDData = MessageToProcess.PIDData.PIDData;
            }
            PIDData.Add((byte)0x00);
            PIDData.Add((byte)0xAA);

            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(MessageToProcess);
            
            return this;
        }

        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2}", new object[] { (byte)0x11 })]
        CState SetFlashMode(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // Sets the message destination to FLASHMID before the OK reply is sent.
            MessageToProcess.DestinationAddress = FLASHMID;

            RespondWithOK(MessageToProcess, PIDData);

            return this;
        }

        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2}", new object[] { (byte)0x0E })]
        CState ExchangeCurrentSoftInfo(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            IPIDBaseV1 CurrentPID;
            IPIDAttributeV1 Attributes;
            byte Byte = 65;

            ushort[] ExpectedID = { PIDDefinitions.CDL_PID_ECM_SERIAL_NUMBER, PIDDefinitions.CDL_PID_ECM_SOFTWARE_PART, 
                                        PIDDefinitions.CDL_PID_ECM_SOFTWARE_FILEID, PIDDefinitions.CDL_PID_ECM_PROGRAMMER_SERIAL };

            // The one message object is re-sent once for each ID found, with its PID set to that
            // ID and its data copied from the value, so up to four responses go out. A value that
            // still holds default data is first replaced by repeating A to Z letters, up to the
            // attribute's maximum length.
            for (int I = 0; I < ExpectedID.Length; I++)
            {
                if (Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDValue(DATALINK.CDL, ExpectedID[I], out CurrentPID))
                {
                    if (CurrentPID.DefaultData == true &&
                        Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDAttributes(DATALINK.CDL, ExpectedID[I], out Attributes))
                    {
                        CurrentPID.ClearData();

                        for (int J = 0; J < Attributes.MaxDataLength; J++)
                        {
                            CurrentPID.Add((byte)((J % 26) + Byte));
                        }
                    }

                    MessageToProcess.PID = ExpectedID[I];
                    MessageToProcess.PIDData.Copy(CurrentPID);

                    Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(MessageToProcess);
                }
            }

            return this;
        }

        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2} COPY(FileIDCode)", new object[] { (byte)0x09 })]
        CState SetFileIdentificationCode(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            IByteDataV1 FileIDCode = PIDData["FileIDCode"];

            IPIDBaseV1 CurrentPID;
            // The OK reply is sent only when the stored file ID value exists. The received code
            // replaces that value's data, and the value is written back to the database.
            if (Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDValue(DATALINK.CDL, PIDDefinitions.CDL_PID_ECM_SOFTWARE_FILEID, out CurrentPID))
            {
                CurrentPID.UpdateData(FileIDCode.GetAllData(), false);
                Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.SetPIDValue(DATALINK.CDL, CurrentPID.PID, CurrentPID, false); 

                RespondWithOK(MessageToProcess, PIDData);
            }

            return this;
        }

        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2}", new object[] { (byte)0x02 })]
        CState HighOrderAddress(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // Command 0x02 resets the counters, so the next DataDownload must start at sequence 0
            // of block 0.
            m_SequenceNumber = 0;
            m_BlockNumber = 0;

            RespondWithOK(MessageToProcess, PIDData);

            return this;
        }

        /// <summary>
        /// Reports progress as the command-response bytes 0x06, block number and sequence number.
        /// DataDownload calls it after the counters have moved on, so finishing block 0 sends 06 01
        /// 00.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2}", new object[] { (byte)0x06 })]
        CState EndOfBlock(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            if(MessageToProcess.PID != PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE)
            {
                MessageToProcess.PID = PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE;
                PIDData = MessageToProcess.PIDData.PIDData;
            }

            PIDData.Clear();
            PIDData.Add((byte)0x06);
            PIDData.Add((byte)m_BlockNumber);
            PIDData.Add((byte)m_SequenceNumber);
            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(MessageToProcess);

            return this;
        }

        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2} COPY(BlockNumber, 1) COPY(CheckSum)", new object[] { (byte)0x0C })]
        CState ExchangeChecksum(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            // Command 0x0C sets the first byte of the BlockNumber field to the current block
            // count, truncated to a byte, and sends the message back.
            IByteDataV1 BlockNumber = PIDData["BlockNumber"];
            IByteDataV1 ByteCount = PIDData["ByteCount"];
            ByteCount.Clear();

            BlockNumber[0] = (byte)m_BlockNumber;

            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(MessageToProcess);

            return this;
        }

        /// <summary>
        /// Commands 0x14 and 0x0F send an OK, then end this state through the manager and return
        /// whatever state EndState gives.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) LIST({0:X2}, {1:X2})", new object[] { (byte)0x14, (byte)0x0F })]
        CState EndFlash(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            RespondWithOK(MessageToProcess, PIDData);

            return Manager.EndState(StateID);
        }

        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_FLASH_COMMAND_RESPONSE }, 
                             "COPY(ByteCount, 1) {0:X2} COPY(Location)", new object[] { (byte)0x13 })]
        CState LocationRequest(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            IByteDataV1 Location = PIDData["Location"];
            IByteDataV1 ByteCount = PIDData["ByteCount"];

            IPIDBaseV1 SerialNumber;
            IPIDAttributeV1 Attribute;
            byte Byte = 65;

            ByteCount.Clear();
            // The Location field gets 0xFF followed by the ECM serial, which is letter-filled
            // first if it still holds default data. If the serial lookup fails, only 0xFF is
            // added.
            Location.Add((byte)0xFF);

            if (Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDValue(DATALINK.CDL, PIDDefinitions.CDL_PID_ECM_SERIAL_NUMBER, out SerialNumber))
            {
                if (SerialNumber.DefaultData == true &&
                    Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.GetPIDAttributes(DATALINK.CDL, PIDDefinitions.CDL_PID_ECM_SERIAL_NUMBER, out Attribute))
                {

                    SerialNumber.ClearData();

                    for (int J = 0; J < Attribute.MaxDataLength; J++)
                    {
                        SerialNumber.Add((byte)((J % 26) + Byte));
                    }
                }

                Location.AddRange(SerialNumber.GetAllData());
            }

            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject.Response(MessageToProcess);

            return this;
        }

        /// <summary>
        /// The message's PID names the first ID. Its payload may hold that value, then the 2-byte
        /// PID of the next ID, then that ID's value. Data is made by copying PIDData and clearing
        /// it, which gives an empty buffer of the same kind.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { PIDDefinitions.CDL_PID_ECM_SOFTWARE_PART, PIDDefinitions.CDL_PID_ECM_PROGRAMMER_SERIAL }, 
                             "COPY(ByteCount, 1) COPY(Data)", new object[] { })]
        CState SetNewID(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            ulong CurrentPID = MessageToProcess.PID;
            ulong NextPID = PIDDefinitions.CDL_PID_ECM_SOFTWARE_PART;
            IByteDataV1 ByteCount = PIDData["ByteCount"];
            ByteCount.Clear();
            IByteDataV1 Data;
            PIDData.Copy(out Data);
            Data.Clear();

            // NextPID is the PID word that ends the current value. It is the programmer serial
            // when the message is for the software part, and the software part otherwise.
            if(CurrentPID == PIDDefinitions.CDL_PID_ECM_SOFTWARE_PART)
            {
                NextPID = PIDDefinitions.CDL_PID_ECM_PROGRAMMER_SERIAL;
            }

            for (int I = 0; I < PIDData.Count; I++)
            {
                // When the PID word is found, the value collected so far is stored and the word's
                // second byte is skipped. The single byte after the word is removed so it is not
                // copied into the next value. For example, for a software part message containing
                // a b c, the programmer serial word, n, x y, the software part gets a b c and the
                // programmer serial gets x y.
                if (PIDData.GetWORD(I) == NextPID)
                {
                    Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.SetPIDValue(DATALINK.CDL, CurrentPID, Data, false);

                    CurrentPID = NextPID;
                    Data.Clear();

                    I++;

                    if (I + 1 < PIDData.Count)
                    {
                        PIDData.RemoveAt(I + 1);
                    }
                }
                else
                {
                    Data.Add(PIDData[I]);
                }
            }

            // Whatever follows the last split is stored under the current ID; an empty remainder
            // writes nothing.
            if (Data.Count > 0)
            {
                Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject.SetPIDValue(DATALINK.CDL, CurrentPID, Data, false);
            }


            // The PID here is not the flash command response, so RespondWithOK switches it and
            // writes the OK into the message's own data.
            RespondWithOK(MessageToProcess, PIDData);

            return this;
        }
        
        [PIDDataQuickProgram(new ulong[] { 0x85 }, 
                             "COPY(ByteCount, 1) COPY(MessageSequenceNumber, 1)", new object[] { })]
        CState DataDownload(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        { 
            IByteDataV1 MessageSequenceNumber = PIDData["MessageSequenceNumber"];

            // Only the low nibble of the sequence byte is compared. A packet out of order is
            // dropped with no reply, and the counters stay where they are.
            if ((byte)(MessageSequenceNumber[0] & 0x0F) == m_SequenceNumber)
            {
                ++m_SequenceNumber;
                // The check uses the value before the increment: accepting sequence 15 wraps the
                // counter to 0, counts a block and reports it through EndOfBlock.
                if (m_SequenceNumber - 1 == 0x0F)
                {
                    m_SequenceNumber = 0;
                    ++m_BlockNumber;

                    EndOfBlock(MessageToProcess, PIDData);
                }
            }

            return this;
        }
    }
}
