/*
 * Base for the states of one file transfer, fixed at construction to a source, destination and
 * file ID. It answers a pause interlock (control 0x05 on PID 143) from the matching peer by
 * echoing control 0x05 with 0xffffff on PID 0x8e, addressed back with the destination before the
 * source.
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
    public class CBDTJ1939TransferFlowControl : CBDTBase
    {
        #region Attributes
        /// <summary>
        /// Readonly triplet compared against every incoming flow-control frame; handlers use it to
        /// ignore frames that belong to other transfers.
        /// </summary>
        protected readonly byte m_Source;
        protected readonly byte m_Destination;
        protected readonly byte m_FileID;
        #endregion Attributes

        #region Construction
        public CBDTJ1939TransferFlowControl(IStateManager Manager, BindingList<CBDTFileParser> BDTFiles, byte Source, byte Destination, byte FileID, long Timeout)
            : base(Manager, BDTFiles, Timeout)
        {
            m_Source = Source;
            m_Destination = Destination;
            m_FileID = FileID;
        }
        public CBDTJ1939TransferFlowControl(IStateManager Manager, byte Source, byte Destination, byte FileID, long Timeout)
            : base(Manager, Timeout)
        {
            m_Source = Source;
            m_Destination = Destination;
            m_FileID = FileID;
        }
        #endregion Construction

        #region Programs
        [Common.States.PIDDataQuickProgram(new ulong[] { 143 },
            "COPY(SourceNumber, 1) " +
            "COPY(DestinationNumber, 1) " +
            "COPY(FileID, 1) " +
            "{0:X2} " +
            "COPY(EndOfMessage)",
            (byte)0x05
            )]
        protected CState ProcessPause(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // The kill timer is reset for every frame that reaches this handler, whether it
            // matches or not.
            ResetKillTimer();

            if (PIDData["SourceNumber"][0] == m_Source &&
                    PIDData["DestinationNumber"][0] == m_Destination &&
                    PIDData["FileID"][0] == m_FileID)
            {
                PIDData.Clear();
                PIDData.Add(m_Destination);
                PIDData.Add(m_Source);
                PIDData.Add(m_FileID);
                PIDData.Add(0x05);
                // 0xffffff fills the three-byte field that carries a segment number in the other
                // flow-control replies.
                PIDData.AddRange(CConversions.UInt64ToList(0xffffff, false, 3));


                MessageToProcess.PID = 0x8e;
                Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);
            }

            return this;
        }
        #endregion Programs
    }
}
