/*
 * Server side of a J1939 block data transfer: it answers management requests and starts a
 * CBDTJ1939Source state for each accepted transfer. An initiate request on PID 140 is first
 * checked for direction. It is then narrowed by data type through GetSubFileType and by data index
 * through GetDataIndex, and the first step that fails sets the status in the reply. The reply is
 * the incoming message itself, rewritten to PID 0x8d with the status in front and the two address
 * bytes swapped. Terminate requests go to the inherited handler, which accepts them from any peer
 * because of the constructor used here.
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
    public class CBDTJ1939Server : CBDTJ1939TransactionManager
    {
        public enum ManagementServiceIdentifier
        {
            InitiateTransactionResponse=0x01,
            TransactionStatusReport = 0x10,
            PlaintextFileVerificationReport = 0x20,
            TerminateTransactionACKNormalCompletion = 0x30,
            TerminateTransactionACKAbort = 0x31,
            TransactionErrorResponse = 0xfe,
        }

        public enum TransactionInitiationStatus
        {
            OK = 0x01,
            Busy = 0x0B,
            Noavailableconnections = 0x21,
            Versionnotsupported = 0x29,
            Inappropriatesecuritylevel = 0x2A,
            Compressionnotsupported = 0x2C,
            Encryptionnotsupported = 0x2D,
            Invalidencryptioncode = 0x2E,
            InsufficientEncryptionforfile = 0x2F,
            CompressionEncryptionOrderNotSupported = 0x30,
            PlaintextFiletoolarge = 0x35,

            Dataindexnotsupported = 0x70,
            Datatypenotsupported = 0x71,
            Unknowndatatypedataindexcombination = 0x72
        }

        public enum TransactionStatusReport
        {
            Waitingforconnection = 0x11,
            Waitingforverification = 0x12,
            Waitingforclosure = 0x13
        }

        public enum TransferOperation
        {
            Write,
            Read
        }

        #region Construction
        public CBDTJ1939Server(IStateManager Manager, BindingList<CBDTFileParser> BDTFiles)
            : base(Manager, BDTFiles)
        { }
        #endregion Construction

        #region Methods
        /// <summary>
        /// Exchanges the first byte of two fields so that a reply addresses the sender: Source 0x20
        /// and Destination 0x80 become 0x80 and 0x20. Both fields are cleared first, so any further
        /// bytes they held are dropped.
        /// </summary>
        public static void SwapDestinationAndSource(IByteDataV1 Destination, IByteDataV1 Source)
        {
            byte Tmp = Source.GetByte(0);
            byte Tmp2 = Destination.GetByte(0);

            Source.Clear();
            Destination.Clear();

            Source.Add(Tmp2);
            Destination.Add(Tmp);

        }
        #endregion Methods

        #region Programs
        [Common.States.PIDDataQuickProgram(new ulong[] { 61450 },
            "COPY(EndOfMessage)")]
        protected Common.States.CState ProtocolsAndServices(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            IByteDataV1 EndOfMessage = PIDData["EndOfMessage"];


            // The captured tail of the message is replaced by a fixed byte sequence, and the same
            // message object is returned as the response while this state stays active.
            PIDData["EndOfMessage"].Clear();

            EndOfMessage.AddRange("01 03 010101 0201FF 0301FF "+
                                    " 02 05 010102 0203ABCDEF 030A0102030405060708090A 0402BBBB 0503CCDDEE");
            Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);
            return this;
        }

        [Common.States.PIDDataQuickProgram(new ulong[] { 140 },
            "COPY(SourceNumber, 1) " +
            "COPY(DestinationNumber, 1) " +
            "COPY(FileID, 1) " +
            "{0:X2} " +
            "COPY(Protocol, 1) " +
            "COPY(DataType, 2) " +
            "COPY(DataIndex, 4) " +
            "COPY(DirectionAndPriority, 1) " +
            "COPY(End)",
            (byte)ManagementServiceIdentifier.InitiateTransactionResponse
            )]
        protected Common.States.CState ProcessTransactionInitiateStatus(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            BindingList<CBDTFileParser> FilteredFiles;
            IDataLinkMessageV1 DataLinkMessage;

            IByteDataV1 Source = PIDData["SourceNumber"];
            IByteDataV1 Destination = PIDData["DestinationNumber"];
            IByteDataV1 FileID = PIDData["FileID"];
            IByteDataV1 DataTypes = PIDData["DataType"];
            IByteDataV1 DataIndex = PIDData["DataIndex"];
            IByteDataV1 DirPriority = PIDData["DirectionAndPriority"];
            IByteDataV1 J1939Protocol = PIDData["Protocol"];

            UInt16 DataTypeInt = DataTypes.GetWORD(0);
            UInt32 DataIndexInt;

            // A destination of 0xFF is replaced by a generated ID, which is passed to the new
            // source state and sent back in the reply.
            if (Destination.GetByte(0) == 0xFF)
            {
                Destination[0] = GetDestinationID();
            }

            TransactionInitiationStatus Status = TransactionInitiationStatus.OK;
            // The top two bits of DirectionAndPriority must be 01, that is 0x40 to 0x7F; any other
            // value is answered with Noavailableconnections without looking at the files.
            if ((DirPriority[0] >> 6) == 0x01)
            {
                if (GetSubFileType(DataTypeInt, out FilteredFiles))
                {
                    DataIndexInt = DataIndex.GetDWORD(0);
                    if (GetDataIndex(DataIndexInt, FilteredFiles))
                    {
                        // The message is copied here, before the PID change and address swap
                        // below, so the new state holds the request as it was received.
                        MessageToProcess.Copy(out DataLinkMessage);
                        Manager.StartNewState(new CBDTJ1939Source(this.Manager, FilteredFiles, DataLinkMessage, Source.GetByte(0), Destination.GetByte(0), FileID.GetByte(0)));
                    }
                    else
                    {
                        Status = TransactionInitiationStatus.Dataindexnotsupported;
                    }
                }
                else
                {
                    Status = TransactionInitiationStatus.Datatypenotsupported;
                }
            }
            else
            {
                Status = TransactionInitiationStatus.Noavailableconnections;
            }

            // The two-byte status goes in front of the Protocol field, and the response is sent
            // whatever the status.
            J1939Protocol.InsertRange(0, CConversions.UInt16ToList((UInt16)Status, true));

            MessageToProcess.PID = 0x8d;
            SwapDestinationAndSource(Destination, Source);

            Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);

            return this;
        }

        /// <summary>
        /// Seeded by the current millisecond, so two calls within the same millisecond give the
        /// same value. Next(0xff) returns 0 to 254, so the result is never the 0xFF it replaces.
        /// </summary>
        protected byte GetDestinationID()
        {
            Random generator = new Random(System.DateTime.Now.Millisecond);
            return ((byte)generator.Next(0xff));
        }
        #endregion Programs
    }
}
