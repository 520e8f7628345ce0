/*
 * Handles the connection phase of a BDT transfer: it answers protocol version requests and
 * connection requests, and on an accepted connection starts a CBDTDataReadState to send the chosen
 * files. Each handler is bound by a PIDDataQuickProgram attribute that lists both the CDL request
 * ID and the other link's request ID, the same pair SetupPIDS picks between. A handler writes its
 * reply bytes into PIDData, sends MessageToProcess back through the plugin manager's Response, and
 * returns this so the state stays active.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Common.States;
using Common;
using Common.Static.Managers;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using UnversionedData.BDT;

namespace BDTManager
{
    public class BDTProtocolConnectionState : CBDTCDLATABase
    {
        public BDTProtocolConnectionState(DATALINK DataLink, IStateManager Manager, BindingList<CBDTFileParser> BDTFiles)
            : base(DataLink, Manager, BDTFiles)
        {

        }

        public override bool Start()
        {
            return base.Start();
        }

        #region PIDData Quick Programs

        /// <summary>
        /// Sends our supported BDT protocol version
        /// </summary>
        /// <param name="MessageToProcess"></param>
        /// <param name="PIDData"></param>
        /// <returns></returns>
        [PIDDataQuickProgram(new ulong[] { 0xF86A, 0xFE15 }, "")]
        protected CState BDTVersionRequest(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // The reply body is these two bytes followed by the two bytes of m_PROTOCOL (2), laid
            // out in the byte order that UInt16ToList's true flag selects.
            PIDData.Add(0x01);//1 byte version info
            PIDData.Add(0x01);//1 byte version
            PIDData.AddRange(CConversions.UInt16ToList((ushort)m_PROTOCOL, true));
            
            Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);
            return this;
        }

        /// <summary>
        /// Responds with a connection response.
        /// </summary>
        /// <param name="MessageToProcess"></param>
        /// <param name="PIDData"></param>
        /// <returns></returns>
        [PIDDataQuickProgram(new ulong[] { 0xF85E, 0xFE17 },
            "COPY(ByteCount, 1) " +
            "COPY(Version, 2) " +
            "COPY(DataType, 2) " +
            "COPY(DataIndex, 4) " +
            "COPY(Flags, 1) " +
            "COPY(EndOfData, 6)")]
        protected CState BDTConnectionRequest(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            // These defaults are overwritten below before they are read; Response always ends up
            // as one of the three codes set in the branches.
            ushort DataType = 0;
            UInt32 DataIndex = 0;

            ConnectionResponse Response = ConnectionResponse.ConnectionAccepted;

            IByteDataV1 ByteCount = PIDData["ByteCount"];
            IByteDataV1 Version = PIDData["Version"];
            IByteDataV1 ucDataType = PIDData["DataType"];
            IByteDataV1 ucDataIndex = PIDData["DataIndex"];
            IByteDataV1 ucFlags = PIDData["Flags"];
            IByteDataV1 ucEndOfData = PIDData["EndOfData"];

            BindingList<CBDTFileParser> ReplyList;
            IDataLinkMessageV1 MessageToReply;

            ByteCount.Clear();

            // Switching the PID to the link's connection response ID turns the incoming request
            // into the reply that is sent at the end of the method.
            MessageToProcess.PID = BDTConnectionResponsePid;
            DataType = ucDataType.GetWORD(0);
            // The data index is only checked once a file list exists for the data type, so an
            // unknown type always answers DataTypeNotSupported (1) and never
            // DataIndexNotSupported.
            if (GetSubFileType(DataType, out ReplyList))
            {
                DataIndex = ucDataIndex.GetDWORD(0);
                if (GetDataIndex(DataIndex, ReplyList))
                {
                    Response = ConnectionResponse.ConnectionAccepted;
                    MessageToProcess.Copy(out MessageToReply);
                    // The new read state takes MessageToReply and later uses it for its request to
                    // send messages, while MessageToProcess carries this reply; this state is
                    // returned and keeps running.
                    Manager.StartNewState(new CBDTDataReadState(DataLink, ReplyList, MessageToReply, Manager), StatePriority.Medium);
                }
                else
                {
                    Response = ConnectionResponse.DataIndexNotSupported;
                }
            }
            else
            {
                Response = ConnectionResponse.DataTypeNotSupported;
            }

            // The byte at offset 3 of EndOfData is replaced by the two byte response code, so the
            // field grows from 6 to 7 bytes; for DataIndexNotSupported, the value 2 is written as
            // a 16-bit code at offsets 3 and 4.
            ucEndOfData.RemoveAt(3);
            ucEndOfData.InsertRange(3, CConversions.UInt16ToList((ushort)Response, true));

            Manager<IPluginHostV1, CBDTPluginManager>.ManagedObject.Response(MessageToProcess);
            return this;
        }

        #endregion
    }
}
