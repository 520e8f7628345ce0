/*
 * Handles calibration requests that arrive on PIDs 0xF840 and 0xF847 by adding CCDL-specific
 * parsing on top of the shared CActiveCalibration session. CanProcessMessage and ProcessMessage
 * both defer to the base class first. They act only when the base rejects a message or sends no
 * reply. In that case ProcessMessage names the first five request bytes as variables and replies
 * through StandardResponse. Each attributed handler pairs a byte pattern for the two PIDs with a
 * calibration command, and most of them only forward to the matching base method. Replies to
 * 0xF847 go out on 0xF848 and all others on 0xF841.
 */
namespace CalibrationManager
{
    using Common.States;
    using ECMPlugin.Views;
    using ECMPlugin.Views.Interfaces;

    /// <summary>
    /// Calibration session on the CCDL link; accepts requests on 0xF840 and 0xF847 and answers on
    /// 0xF841 and 0xF848 respectively.
    /// </summary>
    public class CCDLActiveTest : CActiveCalibration
    {
        /// <summary>
        /// The constructor only forwards its arguments, plus the fixed value 5000, to
        /// CActiveCalibration and adds no state of its own.
        /// </summary>
        public CCDLActiveTest(IStateManager Manager, ushort CalDiagID, IFeatureAttrsV1 Test, IDataLinkMessageV1 Message) : 
                base(Manager, 5000, CalDiagID, Test, Message)
        {

        }

        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // The base class decides first, and the CCDL check below runs only when the base
            // rejects the message, so this method can widen but never narrow what the base
            // accepts.
            bool IsValid = base.CanProcessMessage(MessageToProcess);
            if (!IsValid)
            {
                if ((MessageToProcess.PID == 0xF840) || (MessageToProcess.PID == 0xF847))
                {
                    // Five bytes is the minimum because ProcessMessage defines variables over
                    // bytes 0 through 4; for example, a 4-byte 0xF840 request is refused here
                    // unless the base already accepted it.
                    if (MessageToProcess.PIDData.DataLength >= 5)
                        IsValid = true;
                }
            }
            return IsValid;
        }

        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool IsResponseSent;

            // The base may answer the message itself and report that through IsResponseSent; in
            // that case its returned state is used unchanged and none of the parsing below runs.
            CState ReturnState = base.ProcessMessage(MessageToProcess, out IsResponseSent);
            if (!IsResponseSent)
            {
                // A shorter message leaves the base's state as the result and gets no reply from
                // this class.
                if (MessageToProcess.PIDData.DataLength >= 5)
                {
                    // Earlier variable definitions are cleared so that only this five-byte layout
                    // remains when StandardResponse reads the variables.
                    MessageToProcess.PIDData.PIDData.ClearVariables();
                    // The second and third arguments place the fields at offsets 0, 1, 3 and 4
                    // with widths 1, 2, 1 and 1, which together span exactly the five bytes
                    // checked above.
                    MessageToProcess.PIDData.PIDData.AddVariable("ByteCount", 0, 1);
                    MessageToProcess.PIDData.PIDData.AddVariable("CalibrationIdentifier", 1, 2);
                    MessageToProcess.PIDData.PIDData.AddVariable("HandshakeNumber", 3, 1);
                    MessageToProcess.PIDData.PIDData.AddVariable("ControlBits", 4, 1);
                    ReturnState = StandardResponse(MessageToProcess);
                }
            }
            return ReturnState;
        }

        /// <summary>
        /// Any PID other than 0xF847 gets the 0xF841 response PID.
        /// </summary>
        protected override ulong GetResponsePID(ulong PIDSend)
        {
            // Starting from 0xF841 makes it the fallback, so only an exact 0xF847 changes the
            // answer; for example, 0xF840 and any unrelated PID both map to 0xF841.
            ulong PIDReceive = 0xF841;
            if (PIDSend == 0xF847)
                PIDReceive = 0xF848;
            return PIDReceive;
        }

        /// <summary>
        /// In these patterns the {0:X4} slot is filled from the trailing command argument as four
        /// hex digits, so InitializeCalibrationandDisplayType (0xF000) appears as F000 and
        /// StartCalibrationExecution as 0001.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) 00 COPY(HandshakeNumber, -1) 80 COPY(ControlBits, -1) {0:X4}", (ushort)CalibrationCommand.InitializeCalibrationandDisplayType)]
        protected CState ProcessInitializeCalibration(CQuickProgramMessageData MessageData)
        {
            // Initialization needs no work at this level: the handler keeps the current state and
            // builds no reply itself.
            return this;
        }

        /// <summary>
        /// Unlike the other patterns, the byte after HandshakeNumber is matched against a list of
        /// three values and no command word follows, so an abort is recognised from the control
        /// bits alone.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) LIST(00, C0, 40, @ControlBits)")]
        protected override CState ProcessControlAbort(CQuickProgramMessageData MessageData)
        {
            // Like most handlers below, this override only forwards to the base; it exists so that
            // the CCDL pattern in its attribute is tied to the shared behaviour.
            return base.ProcessControlAbort(MessageData);
        }

        /// <summary>
        /// The idle command word (0x0) is routed to the base interlock handling.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}", (ushort)CalibrationCommand.IdleInputNoCommand)]
        protected override CState ProcessInterlock(CQuickProgramMessageData MessageData)
        {
            return base.ProcessInterlock(MessageData);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}", (ushort)CalibrationCommand.StartCalibrationExecution)]
        protected override CState ProcessTestStart(CQuickProgramMessageData MessageData)
        {
            return base.ProcessTestStart(MessageData);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}", (ushort)CalibrationCommand.ContinueProceed)]
        protected override CState ProcessProceedCommand(CQuickProgramMessageData MessageData)
        {
            return base.ProcessProceedCommand(MessageData);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
        (ushort)CalibrationCommand.IncrementSlider1bySmallStep, (ushort)CalibrationCommand.IncrementSlider1byLargeStep, (ushort)CalibrationCommand.DecrementSlider1bySmallStep, (ushort)CalibrationCommand.DecrementSlider1byLargeStep)]
        protected CState ProcessSlider1Command(CQuickProgramMessageData MessageData)
        {
            // Slider 1 commands 0x10 to 0x13 already equal the SLIDERCHANGES values, so the
            // command word is cast directly; the last argument names the slider.
            return ProcessSliderCommand(MessageData, (SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0), 1);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
            (ushort)CalibrationCommand.IncrementSlider2bySmallStep, (ushort)CalibrationCommand.IncrementSlider2byLargeStep, (ushort)CalibrationCommand.DecrementSlider2bySmallStep, (ushort)CalibrationCommand.DecrementSlider2byLargeStep)]
        protected CState ProcessSlider2Command(CQuickProgramMessageData MessageData)
        {
            // Slider 2 commands sit four above slider 1, so subtracting 4 maps them onto
            // SLIDERCHANGES; for example, IncrementSlider2byLargeStep 0x16 becomes 0x12,
            // IncrementLargeStep.
            return ProcessSliderCommand(MessageData, (SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0) - 4, 2);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, {2:X4}, {3:X4}, @Command)",
            (ushort)CalibrationCommand.IncrementSlider3bySmallStep, (ushort)CalibrationCommand.IncrementSlider3byLargeStep, (ushort)CalibrationCommand.DecrementSlider3bySmallStep, (ushort)CalibrationCommand.DecrementSlider3byLargeStep)]
        protected CState ProcessSlider3Command(CQuickProgramMessageData MessageData)
        {
            // Slider 3 commands use an offset of 8, so DecrementSlider3bySmallStep 0x19 becomes
            // 0x11, DecrementSmallStep.
            return ProcessSliderCommand(MessageData, (SLIDERCHANGES)MessageData.PIDData["Command"].GetWORD(0) - 8, 3);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}", (ushort)CalibrationCommand.SaveNewCalibrationValues)]
        protected override CState ProcessSaveCommand(CQuickProgramMessageData MessageData)
        {
            return base.ProcessSaveCommand(MessageData);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}", (ushort)CalibrationCommand.Revert)]
        protected override CState ProcessRevertCommand(CQuickProgramMessageData MessageData)
        {
            return base.ProcessRevertCommand(MessageData);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) LIST({0:X4}, {1:X4}, @Command)",
            (ushort)CalibrationCommand.YesPositiveResponse, (ushort)CalibrationCommand.NoNegativeResponse)]
        protected CState ProcessYesOrNoCommand(CQuickProgramMessageData MessageData)
        {
            // Yes and No are handled alike: either answer gets only the standard response and the
            // state does not change.
            return StandardResponse(MessageData);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}", (ushort)CalibrationCommand.CommandButtonPressed)]
        protected CState ProcessCommandButtonPressedCommand(CQuickProgramMessageData MessageData)
        {
            // This method is not an override; it forwards to the base handler under a different
            // name so that the CCDL pattern can be attached to it.
            return base.ProcessCommandButtonPressed(MessageData);
        }

        /// <summary>
        /// This is the only pattern that continues past the command word, capturing two more bytes
        /// as StepToGoTo for the base step handler.
        /// </summary>
        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4} COPY(StepToGoTo, 2)", (ushort)CalibrationCommand.GotoCALStepNumber)]
        protected override CState ProcessSetStepNumberCommand(CQuickProgramMessageData MessageData)
        {
            return base.ProcessSetStepNumberCommand(MessageData);
        }

        [PIDDataQuickProgram(new ulong[] { 0xF840, 0xF847 }, "COPY(ByteCount, 1) COPY(CalibrationIdentifier, 2) COPY(HandshakeNumber, 1) 80 COPY(ControlBits, -1) {0:X4}", (ushort)CalibrationCommand.ReportLastCompletionStatusOrStopInDiagnostics)]
        protected CState ProcessStopAndLastCompletionCommand(CQuickProgramMessageData MessageData)
        {
            // On the 0xF847 link this command is handled by the save path; on 0xF840 it only gets
            // the standard echo.
            if (MessageData.Message.PID == 0xF847)
                return base.ProcessSaveCommand(MessageData);
            else
                return StandardResponse(MessageData);
        }
    }
}
