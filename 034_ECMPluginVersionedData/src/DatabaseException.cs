using System;
using System.Runtime.Serialization;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// A simulator database call that failed; the engine's error, where there is one, is the inner exception.
    /// </summary>
    [Serializable]
    public class DatabaseException : Exception
    {
        public DatabaseException(string Message) : base(Message)
        {
        }

        public DatabaseException(string Message, Exception InnerException) : base(Message, InnerException)
        {
        }

        protected DatabaseException(SerializationInfo Info, StreamingContext Context) : base(Info, Context)
        {
        }
    }
}
