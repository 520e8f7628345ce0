namespace Common.Logging
{
    public interface ILoggerListener
    {
        /// <summary>
        /// Called for each message sent to this listener.
        /// </summary>
        void LoggerMessage(LoggerMessage Message);
    }

    /// <summary>
    /// Different types of messages that can be sent out
    /// CriticalError - indicates a problem that should really never happen and should be looked at
    /// UnexpectedFunctionResult - something strange happened that wasn't expected but can be handled gracefully
    ///                            logged as a warning
    /// UnhandledException - passing on errors as specified by outside api's
    /// GeneralMessage - typical logging messages going to the console, etc
    /// ArgumentError - An error in the arguments that were input into the system
    /// </summary>
    public enum LogMessageType
    {
        CriticalError,
        UnexpectedFunctionResult,
        UnhandledException,
        GeneralMessage,
        ArgumentError
    }
}
