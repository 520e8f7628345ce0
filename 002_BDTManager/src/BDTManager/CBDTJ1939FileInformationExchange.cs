/*
 * Runs the file-information step of a J1939 block data transfer for one source, destination and
 * file ID. Start sends two packets on PID 0x8E: the checksum of the file data (sub-code 0x21) and
 * its size (sub-code 0x22). Acknowledgements on PID 0x8F set two flags. Once both flags are set, a
 * verification report (0x23) goes out. When the report is acknowledged with 0x01, this state hands
 * the checksum and size to a new transaction-close state and ends itself. All outgoing packets are
 * built in the same message object's PIDData, which is cleared and refilled before each send.
 */
namespace BDTManager
{
    using System;
    using System.Collections.Generic;
    using Common;
    using Common.States;
    using Common.DataType;
    using UnversionedData.BDT;
    using Common.Static.Managers;
    using BDTManager.Properties;
    using ECMPlugin.Views.Interfaces;

    /// <summary>
    /// Class that implements a J1939 BDT Session State.
    /// This will be a base Class
    /// </summary>
    public class CBDTJ1939FileInformationExchange : CBDTJ1939TransferFlowControl
    {
        /// <summary>
        /// The file contents as a list of byte chunks, in order. Both the checksum and the file
        /// size are computed from it.
        /// </summary>
        protected List<List<byte>> m_Messages;

        protected IDataLinkMessageV1 m_MessageToProcess;

        /// <summary>
        /// These flags are set only by matching acknowledgements whose result is 0x0F. The
        /// verification report is sent only after both are true.
        /// </summary>
        protected bool m_CheckSumReceived;
        protected bool m_FileSizeReceived;

        /// <summary>
        /// These values are cached here so they can be passed to the transaction-close state once
        /// verification succeeds.
        /// </summary>
        protected UInt16 m_Checksum;
        protected UInt16 m_FileSize;
        
        /// <summary>
        /// Constructor for the CBDTJ1939FileInformationExchange
        /// </summary>
        /// <remarks>
        /// PreCondition: none
        /// PostCondition: none
        /// </remarks>
        /// <param name="Manager">A reference to the state manager</param>
        public CBDTJ1939FileInformationExchange(IStateManager Manager, List<List<byte>> Messages, IDataLinkMessageV1 MessageToProcess, byte Source, byte Destination, byte FileID)
            : base(Manager, Source, Destination, FileID, 3000)
        {
            this.m_MessageToProcess = MessageToProcess;
            this.m_Messages = Messages;
        }

        public override bool Start()
        {
            // Both sends reuse this one message and its PIDData, so the file-size packet
            // overwrites the checksum packet's bytes after the host has been given the first one.
            // base.Start runs only after both packets are out.
            this.SendCheckSum(this.m_MessageToProcess, this.m_MessageToProcess.PIDData.PIDData);
            this.SendFileSize(this.m_MessageToProcess, this.m_MessageToProcess.PIDData.PIDData);
            return base.Start();
        }

        /// <summary>
        /// ProcessesChecksumACK
        /// </summary>
        /// MessageToProcess
        /// PIDData[]
        /// SourceNumber
        /// DestinationNumber
        /// FileID
        /// // PID 143 = 33;
        /// Restuls
        [PIDDataQuickProgram(
            new ulong[] { 0x8F },
            "COPY(SourceNumber, 1) COPY(DestinationNumber, 1) COPY(FileID, 1) {0:X2} COPY(ChecksumResults, 2)",
            (byte)0x21)]
        protected virtual CState ProcessChecksumACK(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // The kill timer (3000 given to the base) is reset by any PID 0x8F acknowledgement of
            // this kind, even one for another session.
            this.ResetKillTimer();
            // Acknowledgements for a different source, destination or file ID are ignored, and the
            // state stays unchanged.
            if (PIDData["SourceNumber"][0] == this.m_Source && 
                PIDData["DestinationNumber"][0] == this.m_Destination &&
                PIDData["FileID"][0] == this.m_FileID)
            {
                IByteDataV1 VerificationReportResults = PIDData["ChecksumResults"];
                // Any result other than 0x0F leaves the flag false. The state then keeps waiting,
                // with no retry.
                if (VerificationReportResults.GetWORD(0) == 0x0F)
                {
                    this.m_CheckSumReceived = true;
                    // This call sends nothing until the file-size acknowledgement has also
                    // arrived, so the two acknowledgements can come in either order.
                    this.SendVerificationReport(MessageToProcess, PIDData);
                }
            }

            return this;

        }

        /// <summary>
        /// ProcesseFileSizeACK
        /// </summary>
        /// MessageToProcess
        /// PIDData[]      
        /// Source
        /// Destination
        /// FileID
        /// // PID 143 = 34
        /// Results
        [PIDDataQuickProgram(
            new ulong[] { 0x8F },
            "COPY(SourceNumber, 1) COPY(DestinationNumber, 1) COPY(FileID, 1) {0:X2} COPY(FileSizeResults, 2)",
            (byte)0x22)]
        protected virtual CState ProcessFilesizeACK(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            this.ResetKillTimer();
            if (PIDData["SourceNumber"][0] == this.m_Source && 
                PIDData["DestinationNumber"][0] == this.m_Destination &&
                PIDData["FileID"][0] == this.m_FileID)
            {
                IByteDataV1 FileSizeResults = PIDData["FileSizeResults"];
                if (FileSizeResults.GetWORD(0) == 0x0F)
                {
                    this.m_FileSizeReceived = true;
                    // Whichever acknowledgement arrives second is the one that actually triggers
                    // the report.
                    this.SendVerificationReport(MessageToProcess, PIDData);
                }
            }

            return this;
        }

        /// <summary>
        /// ProcesseVerificationReportACK
        /// </summary>
        /// MessageToProcess
        /// PIDData[]
        /// Source
        /// Desitination
        /// FileID
        /// // PID 143 = 35
        /// Results
        [PIDDataQuickProgram(
            new ulong[] { 0x8F },
            "COPY(SourceNumber, 1) COPY(DestinationNumber, 1) COPY(FileID, 1) {0:X2} COPY(Results, 2)",
            (byte)0x23)]
        protected virtual CState ProcessVerificationReportACK(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            CState ReturnValue = this;

            this.ResetKillTimer();
            if (PIDData["SourceNumber"][0] == this.m_Source && 
                PIDData["DestinationNumber"][0] == this.m_Destination &&
                PIDData["FileID"][0] == this.m_FileID)
            {
                IByteDataV1 Results = PIDData["Results"];
                // Only a result of 0x01 advances the session. Any other value keeps this state
                // running until its timer expires.
                if (Results.GetWORD(0) == 0x01)
                {
                    IDataLinkMessageV1 Response;

                    // The close state gets its own copy of the message to build its packets in.
                    MessageToProcess.Copy(out Response);

                    this.Manager.StartNewState(new CBDTJ1939TransactionClose(
                        this.Manager, 
                        Response, 
                        this.m_Source, 
                        this.m_Destination, 
                        this.m_FileID,
                        this.m_Checksum,
                        this.m_FileSize),
                        StatePriority.Low);

                    // EndState's return value becomes this handler's result, so the manager moves
                    // on from this state.
                    ReturnValue = this.Manager.EndState(this.StateID);
                }
            }

            return ReturnValue;
        }

        protected void SendVerificationReport(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // Send out the verification report packet.
            if (this.m_FileSizeReceived && this.m_CheckSumReceived)
            {
                // The report is built in the acknowledgement's own PIDData. It holds destination,
                // source, file ID, 0x23, then three 0xFF bytes, which is seven bytes in all.
                PIDData.Clear();

                PIDData.Add(this.m_Destination);
                PIDData.Add(this.m_Source);
                PIDData.Add(this.m_FileID);
                PIDData.Add(0x23);

                PIDData.AddRange(CConversions.UInt64ToList(0xFFFFFF, false, 3));

                MessageToProcess.PID = 0x8E;

                ECMPlugin.Views.Interfaces.IPluginHostV1 Host = Common.Static.Managers.Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject;
                Host.Response(MessageToProcess);
            }
        }

        /// <summary>
        /// The chunks are joined in list order before the CCITT checksum is taken, so reordering
        /// the chunks changes the result.
        /// </summary>
        protected int GetChecksum(List<List<byte>> Messages)
        {
            int Count = Messages.Count;

            List<byte> TotalBinary = new List<byte>();
            for (int Counter = 0; Counter < Count; Counter++)
            {
                TotalBinary.AddRange(Messages[Counter]);
            }

            return UnversionedData.Functions.HelperFunctions.GetCCITChecksum(TotalBinary);
        }

        protected void SendCheckSum(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // Checksum:
            this.m_Checksum = (UInt16)this.GetChecksum(this.m_Messages);

            // Proces to send - Send3 PID142
            MessageToProcess.PID = 0x8E;

            PIDData.Clear();
            PIDData.Add(this.m_Destination);
            PIDData.Add(this.m_Source);
            PIDData.Add(this.m_FileID);
            PIDData.Add(0x21);

            // The layout is four header bytes, the two checksum bytes and one 0xFF pad byte. That
            // makes seven bytes, the same length as the file-size and report packets.
            PIDData.AddRange(CConversions.UInt16ToList(this.m_Checksum, true));
            PIDData.Add(0xFF);

            ECMPlugin.Views.Interfaces.IPluginHostV1 Host = Common.Static.Managers.Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject;
            Host.Response(MessageToProcess);
        }

        protected void SendFileSize(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // File size:
            ulong FileSize = (ulong)this.GetFileSize(this.m_Messages);
            // This value is cached for the transaction-close state. The packet below is built from
            // FileSize.
            this.m_FileSize = (UInt16)FileSize;

            // Proces to send - Send3 PID142
            MessageToProcess.PID = 0x8E;

            PIDData.Clear();
            PIDData.Add(this.m_Destination);
            PIDData.Add(this.m_Source);
            PIDData.Add(this.m_FileID);
            // PID 142 = 34
            PIDData.Add(0x22);

            // Size is 3 bytes
            PIDData.AddRange(CConversions.UInt64ToList(FileSize, false, 3));

            ECMPlugin.Views.Interfaces.IPluginHostV1 Host = Common.Static.Managers.Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject;
            Host.Response(MessageToProcess);
        }
    }
}
