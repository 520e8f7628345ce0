/*
 * Handles calibration and diagnostic start requests on the ATA data link while no test is running.
 * A request on PID 0xFE96 or 0xFEA8 is looked up through TryGetTest. When a matching feature
 * exists, a CATAActiveTest state is started for it. Otherwise a reply with handshake 0x00 goes
 * back on the paired reply PID.
 */
using System;
using Common.States;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using Common.Static.Managers;

namespace CalibrationManager
{
    public class CATAInactiveTest : CTestBase
    {
        public CATAInactiveTest(IStateManager Manager)  : base(Manager, -1)
        {
            
        }

        /// <summary>
        /// Maps a request PID to its reply PID: 0xFEA8 gets 0xFEA9, and every other PID, including
        /// 0xFE96, gets 0xFE97.
        /// </summary>
        protected override UInt64 GetResponsePID(UInt64 PIDSend)
        {
            UInt64 ReturnValue = 0xFE97;
            if (PIDSend == 0xFEA8)
            {
                ReturnValue = 0xFEA9;
            }
            return ReturnValue;
        }

        protected override CActiveCalibration GetStateFromFeatureAttribute(Int32 CalDiagID, IDataLinkMessageV1 Message, IFeatureAttrsV1 Attribute)
        {
            return new CATAActiveTest(this.Manager, (UInt16)CalDiagID, Attribute, Message);
        }

        [PIDDataQuickProgram(new UInt64[] { 0xFE96, 0xFEA8 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) 00 COPY(HandshakeNumber, -1) 80 COPY(ControlBits, -1) {0:X4}"
            ,(UInt16)0xF000)]
        protected CState ProcessInitializeCalibration(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            IByteDataV1 CalibrationIdentifier = MessageData.PIDData["CalibrationIdentifier"];
            CActiveCalibration Test;
            // Only 0xFE96 selects a calibration, and 0xFEA8 selects a diagnostic; the choice sets
            // the feature tag prefix that TryGetTest matches.
            TestType Type = (MessageData.Message.PID == 0xFE96) ? TestType.Calibration : TestType.Diagnostic;

            

            if (TryGetTest(Type, CalibrationIdentifier.GetWORD(0), DATALINK.ATA, MessageData.Message, out Test) == true)
            {
                Manager.StartNewState(Test);
            }
            else
            {
                // No feature matched, so CTestBase builds the reply: status byte 0, step number 0
                // from this state, and no errors.
                BuildResponseMessage(MessageData.PIDData, CalibrationIdentifier.GetWORD(0), 0x00);
                MessageData.Message.PID = GetResponsePID(MessageData.Message.PID);
                Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);
            }
            return ReturnValue;
        }

    }
}
