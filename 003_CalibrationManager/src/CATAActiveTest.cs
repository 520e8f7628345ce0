/*
 * Handles messages for an ATA calibration or diagnostic test that is already running, on request
 * PIDs 0xFE96 and 0xFEA8 (the 65174 and 65192 in the attributes). Each handler carries a
 * PIDDataQuickProgram pattern over byte count, calibration identifier, handshake number, control
 * bits and a 16-bit command word. Most handlers pass straight to the matching CActiveCalibration
 * method. CanProcessMessage widens what the base accepts, and ProcessMessage gives a standard
 * reply to accepted messages the base does not go on to process. GetResponsePID maps each request
 * PID to its reply PID.
 */
namespace CalibrationManager
{
   using Common.States;
   using ECMPlugin.Views.Interfaces;

   public class CATAActiveTest : CActiveCalibration
   {

      /// <summary>
      /// Passes the manager, calibration ID, feature attributes and starting message to
      /// CActiveCalibration unchanged, together with the fixed value 5000 used for every ATA active
      /// test.
      /// </summary>
      public CATAActiveTest( IStateManager Manager,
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
      /// Accepts anything the base accepts. It also takes 0xFE96 or 0xFEA8 messages with at least 5
      /// data bytes, which is the size of the layout ProcessMessage maps, so a 4-byte 0xFE96
      /// message is still rejected.
      /// </summary>
      public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
      {
         bool ret = base.CanProcessMessage(MessageToProcess);
         if (!ret)
         {
            if((MessageToProcess.PID == 0xFE96)||
               (MessageToProcess.PID == 0xFEA8))
               {
                  if(MessageToProcess.PIDData.DataLength >=5)
                  {
                     ret = true;
                  }
               }
         }
         return ret;
      }

      /// <summary>
      /// The base handles the message first. When it reports through ProceedToProcess that it did
      /// not proceed, and the payload holds at least 5 bytes, the payload is re-read with a fixed
      /// layout and answered with StandardResponse.
      /// </summary>
      public override CState ProcessMessage( IDataLinkMessageV1 MessageToProcess )
      {


         bool ProceedToProcess;
         CState ret = base.ProcessMessage(MessageToProcess,out ProceedToProcess);
         if ((!ProceedToProcess)&&
             (MessageToProcess.PIDData.DataLength >= 5))
         {
            // Drops any variable definitions already on the payload, so the only names
            // StandardResponse finds are these four: ByteCount at byte 0, the identifier in bytes
            // 1-2, the handshake at byte 3 and the control bits at byte 4.
            MessageToProcess.PIDData.PIDData.ClearVariables();

            MessageToProcess.PIDData.PIDData.AddVariable("ByteCount", 0, 1);
            MessageToProcess.PIDData.PIDData.AddVariable("CalibrationIdentifier", 1, 2);
            MessageToProcess.PIDData.PIDData.AddVariable("HandshakeNumber", 3, 1);
            MessageToProcess.PIDData.PIDData.AddVariable("ControlBits", 4, 1);

            ret = StandardResponse(MessageToProcess);
         }
         return ret;
      }

      /// <summary>
      /// 0xFEA8 requests are answered on 0xFEA9; every other PID, 0xFE96 included, is answered on
      /// 0xFE97.
      /// </summary>
      protected override ulong GetResponsePID(ulong PIDSend)
      {
         ulong ret = 0xFE97;
         if(PIDSend == 0xFEA8)
         {
            ret = 0xFEA9;
         }
         return ret;
      }
      /// <summary>
      /// Matches an initialize request (command word 0xF000) that arrives while this test is
      /// already active. It sends nothing itself and returns this, so the current state stays in
      /// place.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174,65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) 00 COPY(HandshakeNumber, -1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0xF000)]
      protected CState ProcessInitializeCalibration(CQuickProgramMessageData MessageData)
      {
         CState ret = this;

         return ret;
      }
      /// <summary>
      /// This pattern has no command word; the LIST lets ControlBits be 00, C0 or 40, and the base
      /// abort handling decides the resulting state.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) LIST(00, C0, 40, @ControlBits)")]
      protected override CState ProcessControlAbort( CQuickProgramMessageData MessageData )
      {
         CState ret;
            ret = base.ProcessControlAbort(MessageData);
         return ret;
      }
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0000)]
      protected override CState ProcessInterlock( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessInterlock(MessageData);

         return ret;
      }
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0001)]
      protected override CState ProcessTestStart( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessTestStart(MessageData);

         return ret;
      }
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0004)]
      protected override CState ProcessProceedCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessProceedCommand(MessageData);
         return ret;
      }      
      /// <summary>
      /// The four words 0x0010, 0x0012, 0x0011 and 0x0013 fill {0} to {3} of the LIST and are
      /// captured as Command. The word is cast to SLIDERCHANGES unchanged and tagged as slider 1.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
         (ushort)0x0010,(ushort)0x0012,(ushort)0x0011,(ushort)0x0013)]
      protected CState ProcessSlider1Command(CQuickProgramMessageData MessageData)
      {
         CState ret;

         ret = base.ProcessSliderCommand(MessageData,(SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0),1);

         return ret;
      }
      /// <summary>
      /// Shifts the slider-2 words down by 4 into the slider-1 range before calling the shared base
      /// handler. For example, 0x0016 minus 4 gives 0x0012, and slider index 2 tells the base which
      /// slider moved.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
         (ushort)0x0014,(ushort)0x0016,(ushort)0x0015,(ushort)0x0017)]
      protected CState ProcessSlider2Command(CQuickProgramMessageData MessageData)
      { 
         CState ret;
         ret = base.ProcessSliderCommand(MessageData,(SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0)-4,2);

         return ret;
      }
      /// <summary>
      /// Uses the same scheme shifted by 8, so 0x0018 to 0x001B become 0x0010 to 0x0013. The base
      /// therefore sees one set of SLIDERCHANGES values for all three sliders.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
         (ushort)0x0018,(ushort)0x001A,(ushort)0x0019,(ushort)0x001B)]
      protected CState ProcessSlider3Command(CQuickProgramMessageData MessageData)
      {
         CState ret;
         ret = base.ProcessSliderCommand(MessageData,(SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0 )-8,3);


         return ret;
      }
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0030)]
      protected override CState ProcessSaveCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessSaveCommand(MessageData);

   
         return ret;
      }
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0032)]
      protected override CState ProcessRevertCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessRevertCommand(MessageData);

         return ret;
      }
           

      /// <summary>
      /// Command 0x0002 or 0x0003 (captured as Command) gets only the standard acknowledgement from
      /// StandardResponse.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, @Command)",
               (ushort)0x0002,(ushort)0x0003)]
      protected  CState ProcessYesOrNoCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.StandardResponse(MessageData);

         return ret;
      }
      /// <summary>
      /// A button press (0x0023) is only acknowledged through StandardResponse; no ATA-specific
      /// handling is attached.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0023)]
      protected  CState ProcessCommandButtonPressedCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.StandardResponse(MessageData);

         return ret;
      }
      /// <summary>
      /// The pattern also captures the two bytes after the command word as StepToGoTo; the step
      /// change itself is left to the base handler.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4} COPY(StepToGoTo, 2)",
               (ushort)0x0020)]
      protected override CState ProcessSetStepNumberCommand( CQuickProgramMessageData MessageData )
      {
         CState ret = base.ProcessSetStepNumberCommand(MessageData);
      

         return ret;
      }
      /// <summary>
      /// Command 0x0005 is treated as a save on 0xFEA8 requests and only acknowledged on 0xFE96
      /// requests.
      /// </summary>
      [PIDDataQuickProgram(new ulong[] { 65174, 65192 },
         "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}",
               (ushort)0x0005)]
      protected CState ProcessStopAndLastCompletionCommand(CQuickProgramMessageData MessageData)
      {
         CState ret;
         if (MessageData.Message.PID == 0xFEA8)
         {
            ret = base.ProcessSaveCommand(MessageData);
         }
         else
         {
            ret = base.StandardResponse(MessageData);
         }
         return ret;
      }
   }
}
