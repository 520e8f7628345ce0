using System;

namespace Common.Logging
{
    /// <summary>
    /// This class is the logger message.  It contains all of the information for each logger
    /// that will be provided to external source.
    /// </summary>
    public class LoggerMessage
    {
        /// <summary>
        /// Represents the context the message was sent in.
        /// </summary>
        private string m_Context;
        /// <summary>
        /// The string message.
        /// </summary>
        private string m_Message;
        /// <summary>
        /// The type of log message being sent.
        /// </summary>
        private LogMessageType m_MessageType;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="Context">The context string where the string is created</param>
        /// <param name="Message">The message to be logged</param>
        /// <param name="MessageType">The type of message to log</param>
        public LoggerMessage(string Context, string Message, LogMessageType MessageType)
        {
            m_Context = Context;
            m_Message = Message;
            m_MessageType = MessageType;
        }

        /// <summary>
        /// This method forms a string message that contains all the pertinent information for
        /// the message.  This message consists of the context the logger message was created in
        /// and just the message.  The message type is not included.
        /// </summary>
        /// <returns>The logger formed string message</returns>
        public string GetLoggerString()
        {
            // The empty default is returned only if neither assignment runs. Null context or
            // message values format as empty text rather than throwing.
            string FormattedMessage = string.Empty;

            try
            {
                FormattedMessage = string.Format("({0}) {1}",
                                                 m_Context,
                                                 m_Message);
            }
            catch (Exception ex)
            {
                // The failure text replaces the formatted message, so callers always receive a
                // string.
                FormattedMessage = "An error occurred while attempting to form the logger string. " + ex.Message;
            }

            return (FormattedMessage);
        }

        /// <summary>
        /// Property to access the context member
        /// </summary>
        public string Context
        {
            get { return (m_Context); }
        }

        /// <summary>
        /// Property to access the message string
        /// </summary>
        public string Message
        {
            get { return (m_Message); }
        }

        /// <summary>
        /// Property to access the message type string
        /// </summary>
        public LogMessageType MessageType
        {
            get { return (m_MessageType); }
        }
    }
}
