/*
 * Defines the numeric codes used by the calibration states: the command words carried in
 * calibration requests, error and completion codes, and the four kinds of slider step.
 */
namespace CalibrationManager
{
    using Common.Static.Managers;
    using Common.States;
    using ECMPlugin.Views;
    using ECMPlugin.Views.Enums;
    using ECMPlugin.Views.Interfaces;

    public enum CalibrationCommand : int
    {
        IdleInputNoCommand = 0x0,
        StartCalibrationExecution = 0x1,
        YesPositiveResponse = 0x2,
        NoNegativeResponse = 0x3,
        ContinueProceed = 0x4,
        ReportLastCompletionStatusOrStopInDiagnostics = 0x5,
        SpecialProceedAutoStepthroughsetup = 0x6,
        /// <summary>
        /// Slider commands come in blocks of four, one block per slider, each block 4 above the
        /// last; the slider handlers undo this by subtracting 4 or 8.
        /// </summary>
        IncrementSlider1bySmallStep = 0x10,
        DecrementSlider1bySmallStep = 0x11,
        IncrementSlider1byLargeStep = 0x12,
        DecrementSlider1byLargeStep = 0x13,
        IncrementSlider2bySmallStep = 0x14,
        DecrementSlider2bySmallStep = 0x15,
        IncrementSlider2byLargeStep = 0x16,
        DecrementSlider2byLargeStep = 0x17,
        IncrementSlider3bySmallStep = 0x18,
        DecrementSlider3bySmallStep = 0x19,
        IncrementSlider3byLargeStep = 0x1a,
        DecrementSlider3byLargeStep = 0x1b,
        Reserved1 = 0x1c,
        Reserved2 = 0x1d,
        CheckboxSelected = 0x1e,
        CheckboxDeselected = 0x1f,
        GotoCALStepNumber = 0x20,
        Reserved3 = 0x21,
        Reserved4 = 0x22,
        CommandButtonPressed = 0x23,
        SaveNewCalibrationValues = 0x30,
        ReverttoDefaultValues = 0x31,
        Revert = 0x32,
        /// <summary>
        /// This value lies far above the other commands and is cast to ushort where it is used in
        /// attribute patterns.
        /// </summary>
        InitializeCalibrationandDisplayType = 0xf000,
    }

    public enum TestErrors : int
    {
        AbortedByUser = 6,
        AbortedByECM = 9,
        CalibrationValueNotSaved = 0x106,
    }

    public enum CalibrationCompletionStatus : int
    {
        NotCompleted = 0,
        Unsuccessful = 1,
        SuccessfulWithOutErrors = 2,
        SuccessfulWithErrors = 3,
    }

    public enum SLIDERCHANGES : int
    {
        /// <summary>
        /// These values equal the slider 1 commands, so a slider 1 command word converts by a plain
        /// cast and the other sliders need only an offset.
        /// </summary>
        IncrementSmallStep = 0x10,
        DecrementSmallStep = 0x11,
        IncrementLargeStep = 0x12,
        DecrementLargeStep = 0x13,
    }
}
