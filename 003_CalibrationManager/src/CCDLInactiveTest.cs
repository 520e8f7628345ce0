/*
 * Handles CDL messages while no test is running. An initialize request on 0xF840 or 0xF847 either
 * starts a CCDLActiveTest through the state manager or is answered directly. GetResponsePID and
 * GetStateFromFeatureAttribute supply the CDL reply PIDs and the active state class.
 */
namespace CalibrationManager
{
   using Common.States;
   using ECMPlugin.Views.Enums;
   using ECMPlugin.Views.Interfaces;


   public class CCDLInactiveTest : CTestBase
   {
      public CCDLInactiveTest( IStateManager Manager )
            : base( Manager,-1 )
      {
         
      }

      protected override ulong GetResponsePID(ulong PIDSend)
      {
         ulong ret = 0xF841;
         if (PIDSend == 0xF847)
         {
            ret = 0xF848;
         }
         return ret;
      }

      protected override CActiveCalibration GetStateFromFeatureAttribute(int CalDiagID, IDataLinkMessageV1 Message, IFeatureAttrsV1 Attribute)
      {
         // Builds the CDL active state for the identifier, feature attributes and triggering
         // message.
         return new CCDLActiveTest(Manager, (ushort)CalDiagID,Attribute,Message);
      }

      
      [PIDDataQuickProgram(new ulong[] { 0xF840,0xF847 },
             "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) 00 COPY(HandshakeNumber, -1) 80 COPY(ControlBits, -1) {0:X4}",
           (ushort)0xF000)]
      protected CState ProcessInitializeCalibration( CQuickProgramMessageData MessageData )
      {
         CState ret = this;
         CActiveCalibration Test;
         IByteDataV1 CalData = MessageData.PIDData["CalibrationIdentifier"];
        
        
         TestType Type;
         // 0xF840 asks for a calibration; 0xF847 asks for a diagnostic test.
         if(MessageData.Message.PID == 0xF840)
         {
            
            Type = (CTestBase.TestType.Calibration);
         }
         else
         {
            
            Type = (CTestBase.TestType.Diagnostic);
         }
        
         // Looks up the test by type and by the 16-bit identifier from the request. On success the
         // new state starts through Manager, and this method still returns this.
         if(TryGetTest(Type,CalData.GetWORD(0),DATALINK.CDL,MessageData.Message,out  Test))
         {
            Manager.StartNewState(Test);
         }
         else
         {
            // On failure, the reply is built in place with the identifier and 0. The PID is then
            // swapped from the request value (0xF840 to 0xF841, 0xF847 to 0xF848) and the reply is
            // sent through the plugin host's Response.
            BuildResponseMessage(MessageData.PIDData,CalData.GetWORD(0),0);
            MessageData.Message.PID = GetResponsePID(MessageData.Message.PID);
            
            Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);
         }

         return ret;
      }
   }

}
