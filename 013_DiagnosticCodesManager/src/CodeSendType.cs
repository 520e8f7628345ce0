namespace DiagnosticCodesManager
{
    /// <summary>
    /// This defines what type of code we need to send when we parse it out in the manufacturer specific states.
    /// </summary>
    public enum CodeSendType
    {
        /// <summary>
        /// Picks what kind of code a parsed message turns into.
        /// </summary>
        Diagnostic,
        Event,
        SPN,
    }
}
