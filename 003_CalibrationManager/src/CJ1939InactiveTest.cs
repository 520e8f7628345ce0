/*
 * Handles J1939 messages while no test is running. An initialize request on PID 138 or 147 either
 * starts a CJ1939ActiveTest through the state manager or is answered directly with the identifier
 * and 0. GetResponsePID and GetStateFromFeatureAttribute supply the J1939 reply PIDs and the
 * active state class.
 */
namespace CalibrationManager
{
   using Common.States;
   using ECMPlugin.Views.Enums;
   using ECMPlugin.Views.Interfaces;
   using ECMPlugin.Views.J1939PGNs;
   
   public class CJ1939InactiveTest : CTestBase
   {
      public CJ1939InactiveTest( IStateManager Manager )
            : base( Manager,-1 )
      {
         
      }

      protected override ulong GetResponsePID(ulong PIDSend)
      {
         ulong ret = 0x8b;
         if (PIDSend == 0x93)
         {
            ret = 0x94;
         }
         return ret;
      }
      protected override CActiveCalibration GetStateFromFeatureAttribute(int CalDiagID, IDataLinkMessageV1 Message, IFeatureAttrsV1 Attribute)
      {
         // Builds the J1939 active state from the identifier, attributes and triggering message.
         return new CJ1939ActiveTest(Manager, (ushort)CalDiagID,Attribute,Message);
      }
 
      
      [J1939PIDDataQuickProgram(new ulong[] { 138, 147 }, new PGN[] { (PGN)0xEF00 }, null,
             "COPY(CalibrationIdentifier, 2) 00 COPY(HandshakeNumber, -1) 80 COPY(ControlBits, -1) {0:X4}",
           (ushort)0xF000)]
      protected CState ProcessInitializeCalibration( CQuickProgramMessageData MessageData )
      {
         CState ret = this;
         CActiveCalibration Test;
         IByteDataV1 CalData = MessageData.PIDData["CalibrationIdentifier"];


         TestType Type;
         // PID 138 asks for a calibration; 147 asks for a diagnostic test.
         if (MessageData.Message.PID == 138)
         {
            Type = (CTestBase.TestType.Calibration);
         }
         else
         {
            Type = (CTestBase.TestType.Diagnostic);
         }

         // On success the new state starts through Manager, while this method returns this in both
         // branches.
         if (TryGetTest(Type, CalData.GetWORD(0), DATALINK.J1939, MessageData.Message, out Test))
         {
            Manager.StartNewState(Test);
         }
         else
         {
            // The reply reuses the request payload. GetResponsePID reads the request PID before it
            // is overwritten, so 138 becomes 0x8B and 147 becomes 0x94.
            BuildResponseMessage(MessageData.PIDData, CalData.GetWORD(0), 0);
            MessageData.Message.PID = GetResponsePID(MessageData.Message.PID);

            Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);
         }

         return ret;
      }
   }

}
