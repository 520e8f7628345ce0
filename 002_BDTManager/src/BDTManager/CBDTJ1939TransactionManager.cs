/*
 * Base for states that take part in a J1939 transaction and answer its termination. The handler on
 * PID 140 accepts either terminate command, 0x30 or 0x31, and echoes it back on PID 0x8d with the
 * addresses reversed. Whether the sender must match depends on the constructor. The files-only
 * constructor leaves m_TransactionStarted false and accepts any peer. The addressed constructor
 * sets it and requires a matching source, destination and file ID.
 */
using System.Collections.Generic;
using System.ComponentModel;
using Common;
using Common.States;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using UnversionedData.BDT;

namespace BDTManager
{
    public class CBDTJ1939TransactionManager : CBDTBase
    {
        #region Attributes
        /// <summary>
        /// False unless the addressed constructor ran; being readonly, it cannot change after
        /// construction.
        /// </summary>
        protected readonly bool m_TransactionStarted;
        protected readonly byte m_Source;
        protected readonly byte m_Destination;
        protected readonly byte m_FileID;
        #endregion Attributes

        #region Construction
        public CBDTJ1939TransactionManager(IStateManager Manager, BindingList<CBDTFileParser> BDTFiles)
            : base(Manager, BDTFiles)
        { }
        public CBDTJ1939TransactionManager(IStateManager Manager, byte Source, byte Destination, byte FileID, long Timeout)
            : base(Manager, Timeout)
        {
            m_Source = Source;
            m_Destination = Destination;
            m_FileID = FileID;
            m_TransactionStarted = true;
        }
        #endregion Construction

        #region Programs
        [Common.States.PIDDataQuickProgram(new ulong[] { 140 },
            "COPY(SourceNumber, 1) " +
            "COPY(DestinationNumber, 1) " +
            "COPY(FileID, 1) " +
            "LIST({0:X2}, {1:X2}, @Command)",
            (byte)CBDTJ1939Server.ManagementServiceIdentifier.TerminateTransactionACKNormalCompletion,
            (byte)CBDTJ1939Server.ManagementServiceIdentifier.TerminateTransactionACKAbort
            )]
        protected Common.States.CState ProcessTerminateTransaction(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            CState retVal = this;

            ResetKillTimer();

            // Short-circuits: when no transaction has started, the identifiers are not compared at
            // all.
            if (!m_TransactionStarted ||
                    (PIDData["SourceNumber"][0] == m_Source &&
                    PIDData["DestinationNumber"][0] == m_Destination &&
                    PIDData["FileID"][0] == m_FileID))
            {
                IByteDataV1 command = PIDData["Command"];

                // The received command byte is echoed, so normal completion is acknowledged as
                // 0x30 and an abort as 0x31.
                SendTransactionTerminationACK(MessageToProcess, PIDData, (CBDTJ1939Server.ManagementServiceIdentifier)(command[0]),
                    PIDData["SourceNumber"].GetByte(0),
                    PIDData["DestinationNumber"].GetByte(0),
                    PIDData["FileID"].GetByte(0));

            }

            return retVal;
        }

        /// <summary>
        /// The payload is Destination, Source, file ID, command, then 0xffffff in three bytes.
        /// Passing the received numbers in their received order makes the reply address the sender.
        /// </summary>
        protected void SendTransactionTerminationACK(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData, CBDTJ1939Server.ManagementServiceIdentifier TerminationCommand, byte Source, byte Destination, byte FileID)
        {
            PIDData.Clear();
            PIDData.Add(Destination);
            PIDData.Add(Source);
            PIDData.Add(FileID);
            PIDData.Add((byte)TerminationCommand);
            PIDData.AddRange(CConversions.UInt64ToList(0xffffff, false, 3));


            MessageToProcess.PID = 0x8d;
            Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);
        }
        #endregion Programs
    }
}
