/*
 * An Exception subclass with no members of its own; each of its three constructors passes its
 * arguments straight to the matching base constructor.
 */
using System;
using System.Runtime.Serialization;

namespace ECMPlugin.Adapters.Loader
{
    [Serializable()]
    public class AssemblyNotLoadedException : Exception
    {
        /// <summary>
        /// Serialization constructor that goes with the Serializable attribute, letting serialized
        /// instances be rebuilt.
        /// </summary>
        public AssemblyNotLoadedException (SerializationInfo info , StreamingContext context) : base(info, context) {}
        public AssemblyNotLoadedException (string Message) : base(Message) {}
        public AssemblyNotLoadedException (String Message, Exception InnerException) : base(Message, InnerException) {}

    }
}
