namespace BDTManager
{
    using System;
    using Common;
    using Common.States;
    using UnversionedData.BDT;
    using Common.Static.Managers;
    using ECMPlugin.Views.Interfaces;

    /// <summary>
    /// Class that implements a J1939 BDT Session State.
    /// This will be a base Class
    /// </summary>
    public class CBDTJ1939TransactionClose : CBDTJ1939TransactionManager
    {
        /// <summary>
        /// Message object copied over from the information exchange state and reused for every send
        /// from this state.
        /// </summary>
        IDataLinkMessageV1 m_MessageToProcess;
        UInt16 m_Checksum;
        UInt16 m_FileSize;

        /// <summary>
        /// Constructor for the CBDTJ1939TransactionClose
        /// </summary>
        /// <remarks>
        /// PreCondition: none
        /// PostCondition: none
        /// </remarks>
        /// <param name="Manager">A reference to the state manager</param>
        public CBDTJ1939TransactionClose(IStateManager Manager, IDataLinkMessageV1 MessageToProcess, byte Source, byte Destination, byte FileID, UInt16 Checksum, UInt16 FileSize)
            : base(Manager, Source, Destination, FileID, 3000)
        {
            this.m_MessageToProcess = MessageToProcess;
            this.m_Checksum = Checksum;
            this.m_FileSize = FileSize;
        }

        public override bool Start()
        {
            // The normal completion message goes out as soon as this state starts, before any
            // plain text request has arrived.
            this.SendNormalCompletion(this.m_MessageToProcess, this.m_MessageToProcess.PIDData.PIDData);
            return base.Start();
        }

        [PIDDataQuickProgram(
            new ulong[] { 0x8C },
            "COPY(SourceNumber, 1) COPY(DestinationNumber, 1) COPY(FileID, 1) {0:X2} COPY(Status, 1) COPY(Checksum, 2)",
            (byte)0x20)]
        protected virtual CState VerifyPlainTextFile(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            CState ReturnValue = this;

            this.ResetKillTimer();

            // check that the requested source, destination, and file ID are correct
            if (PIDData["SourceNumber"][0] == this.m_Source &&
                PIDData["DestinationNumber"][0] == this.m_Destination &&
                PIDData["FileID"][0] == this.m_FileID)
            {
                IByteDataV1 Status = PIDData["Status"];
                IByteDataV1 Checksum = PIDData["Checksum"];

                // Any other status is ignored, and no reply is sent.
                if (Status[0] == 0x01)
                {
                    // Compared with the checksum computed by the information exchange state for
                    // the same file.
                    if (Checksum.GetWORD(0) == this.m_Checksum)
                    {
                        // Matching checksum: report 0x01 with 0xFFFF filler.
                        this.SendPlainTextFileMessage(MessageToProcess, PIDData, 0x01, 0xFFFF);
                    }
                    else
                    {
                        // Mismatched checksum: report 0x04 with detail value 0x38.
                        this.SendPlainTextFileMessage(MessageToProcess, PIDData, 0x04, 0x38);
                    }
                }
            }

            return ReturnValue;
        }

        protected void SendPlainTextFileMessage(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData, byte Report, UInt16 Message)
        {
            // Set to do the plain text file transfer procedure
            PIDData.Clear();

            // Outgoing messages swap the two IDs relative to the incoming fields checked above.
            PIDData.Add(this.m_Destination); // Send to dest with source ID
            PIDData.Add(this.m_Source);
            PIDData.Add(this.m_FileID);
            PIDData.Add(0x20);
            PIDData.Add(Report);
            PIDData.AddRange(CConversions.UInt16ToList(Message, true));

            // Send3 PID141
            MessageToProcess.PID = 0x8D;
            ECMPlugin.Views.Interfaces.IPluginHostV1 Host = Common.Static.Managers.Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject;
            Host.Response(MessageToProcess);
        }

        protected void SendNormalCompletion(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // Set to do the normal completion procedure
            PIDData.Clear();

            PIDData.Add(this.m_Destination); // Send to dest with source ID
            PIDData.Add(this.m_Source);
            PIDData.Add(this.m_FileID);
            PIDData.Add(0x30);

            // Three bytes of 0xFF fill the rest of the completion message.
            PIDData.AddRange(CConversions.UInt64ToList(0xFFFFFF, false, 3));

            // Send3 PID142
            MessageToProcess.PID = 0x8E;

            ECMPlugin.Views.Interfaces.IPluginHostV1 Host = Common.Static.Managers.Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject;
            Host.Response(MessageToProcess);
        }
    }
}
