/*
 * Handles J1939 messages for a calibration or diagnostic test that is already running, on request
 * PIDs 0x8A and 0x93 (138 and 147 in the attributes). Each handler's J1939PIDDataQuickProgram
 * pattern also names PGN 0xEF00 and covers calibration identifier, handshake number, control bits
 * and a 16-bit command word, with no byte-count prefix. Most handlers forward to the
 * CActiveCalibration method of the same role. CanProcessMessage widens what the base accepts,
 * ProcessMessage answers accepted messages the base does not process, and GetResponsePID picks the
 * reply PID.
 */
namespace CalibrationManager
{
   using Common.States;
   using ECMPlugin.Views.Interfaces;
   using ECMPlugin.Views.J1939PGNs;

   public class CJ1939ActiveTest : CActiveCalibration
   {
      /// <summary>
      /// Forwards everything to CActiveCalibration together with the fixed value 5000 used by every
      /// J1939 active test.
      /// </summary>
      public CJ1939ActiveTest(IStateManager Manager,
               ushort CalDiagID,
               IFeatureAttrsV1 Test,
               IDataLinkMessageV1 Message
            )
            : base( Manager,5000,
                  CalDiagID,
                  Test,
                  Message )
      {
         
      }


      /// <summary>
      /// Accepts anything the base accepts. It also takes 0x8A or 0x93 messages that carry at least
      /// 4 data bytes.
      /// </summary>
      public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
      {
         bool ret = base.CanProcessMessage(MessageToProcess);
         if (!ret)
         {
            if((MessageToProcess.PID == 0x8A)||
               (MessageToProcess.PID == 0x93))
               {
                  if(MessageToProcess.PIDData.DataLength >=4)
                  {
                     ret = true;
                  }
               }
         }
         return ret;

      }

      /// <summary>
      /// After the base runs, a message it did not proceed with is re-read with a fixed layout and
      /// given StandardResponse, but only when the payload is 5 bytes or longer.
      /// </summary>
      public override CState ProcessMessage( IDataLinkMessageV1 MessageToProcess )
      {
         bool ProceedToProcess;
         CState ret = base.ProcessMessage(MessageToProcess,out ProceedToProcess);
         if ((!ProceedToProcess)&&
             (MessageToProcess.PIDData.DataLength >= 5))
         {
            // Replaces any earlier variable layout with one that has no byte count: the identifier
            // in bytes 0-1, the handshake at byte 2 and the control bits at byte 3.
            MessageToProcess.PIDData.PIDData.ClearVariables();

            MessageToProcess.PIDData.PIDData.AddVariable("CalibrationIdentifier", 0, 2);
            MessageToProcess.PIDData.PIDData.AddVariable("HandshakeNumber", 2, 1);
            MessageToProcess.PIDData.PIDData.AddVariable("ControlBits", 3, 1);

            ret = StandardResponse(MessageToProcess);
         }
         return ret;
      }
      /// <summary>
      /// 0x93 requests are answered on 0x94; every other PID, 0x8A included, is answered on 0x8B.
      /// </summary>
      protected override ulong GetResponsePID(ulong PIDSend)
      {
         ulong ret = 0x8b;
         if(PIDSend == 0x93)
         {
            ret = 0x94;
         }
         return ret;
      }

      /// <summary>
      /// An initialize request (0xF000) received while a test is active sends nothing here and
      /// returns this, so the running state is kept.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
             "COPY(CalibrationIdentifier, 2) 00 COPY(HandshakeNumber, -1) 80 COPY(ControlBits, -1) {0:X4}",
           (ushort)0xF000)]
      protected CState ProcessInitializeCalibration( CQuickProgramMessageData MessageData )
      {
         CState ret = this;
     
         return ret;
      }
      /// <summary>
      /// The pattern has no command word; ControlBits may be 00, C0 or 40, and the base decides the
      /// resulting state.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) LIST(00, C0, 40, @ControlBits)")]
      protected override CState ProcessControlAbort( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessControlAbort(MessageData);
      

         return ret;
      }
      /// <summary>
      /// Interlock (0x0000) is passed straight to the base handler.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0000)]
      protected override CState ProcessInterlock( CQuickProgramMessageData MessageData )
      {
         CState ret =  base.ProcessInterlock(MessageData);
         return ret;
      }
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0001)]
      protected override CState ProcessTestStart( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessTestStart(MessageData);
    
        
         return ret;
      }
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0004)]
      protected override CState ProcessProceedCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessProceedCommand(MessageData);

         return ret;
      }      
      /// <summary>
      /// Words 0x0010, 0x0012, 0x0011 and 0x0013 fill {0} to {3} and are captured as Command; they
      /// reach ProcessSliderCommand unchanged as slider 1.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
         (ushort)0x0010,(ushort)0x0012,(ushort)0x0011,(ushort)0x0013)]
      protected CState ProcessSlider1Command(CQuickProgramMessageData MessageData)
      {
         return ProcessSliderCommand(MessageData,(SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0),1);
      }
      /// <summary>
      /// Subtracts 4 so the slider-2 words land in the slider-1 range, for example 0x0017 becomes
      /// 0x0013; index 2 names the slider.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
         (ushort)0x0014,(ushort)0x0016,(ushort)0x0015,(ushort)0x0017)]
      protected CState ProcessSlider2Command(CQuickProgramMessageData MessageData)
      { 
         CState ret = base.ProcessSliderCommand(MessageData,(SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0)-4,2);
  
         return ret;
      }
      /// <summary>
      /// Subtracts 8, so 0x001A becomes 0x0012; the shared handler therefore only ever sees the
      /// 0x0010 to 0x0013 values.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
         (ushort)0x0018,(ushort)0x001A,(ushort)0x0019,(ushort)0x001B)]
      protected CState ProcessSlider3Command(CQuickProgramMessageData MessageData)
      {
         return ProcessSliderCommand(MessageData,(SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0)-8,3);
      }
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0030)]
      protected override CState ProcessSaveCommand( CQuickProgramMessageData MessageData )
      {
         return base.ProcessSaveCommand(MessageData);
   
      }
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0032)]
      protected override CState ProcessRevertCommand( CQuickProgramMessageData MessageData )
      {
         return base.ProcessRevertCommand(MessageData);
      }
           

      /// <summary>
      /// Commands 0x0002 and 0x0003 only receive StandardResponse.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, @Command)",
               (ushort)0x0002,(ushort)0x0003)]
      protected  CState ProcessYesOrNoCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.StandardResponse(MessageData);

         return ret;
      }
      /// <summary>
      /// Unlike the yes/no handler, a button press (0x0023) is routed to the base
      /// ProcessCommandButtonPressed.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0023)]
      protected  CState ProcessCommandButtonPressedCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessCommandButtonPressed(MessageData);

         return ret;
      }
      /// <summary>
      /// The two bytes after the command word are captured as StepToGoTo for the base step handler.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4} COPY(StepToGoTo, 2)",
               (ushort)0x0020)]
      protected override CState ProcessSetStepNumberCommand( CQuickProgramMessageData MessageData )

      {
         CState ret = base.ProcessSetStepNumberCommand(MessageData);
      

         return ret;
      }
      /// <summary>
      /// Command 0x0005 goes through this class's ProcessSaveCommand override on 0x93 requests and
      /// only gets StandardResponse on 0x8A requests.
      /// </summary>
      [J1939PIDDataQuickProgram(new ulong[] { 138,147 }, new PGN[] { (PGN)0xEF00 }, null,
         "COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0005)]
      protected CState ProcessStopAndLastCompletionCommand(CQuickProgramMessageData MessageData)
      {
         CState ret;
         if (MessageData.Message.PID == 0x0093)
         {
            ret = ProcessSaveCommand(MessageData);
         }
         else
         {
            ret = StandardResponse(MessageData);
         }
         return ret;
      }
   }
}
