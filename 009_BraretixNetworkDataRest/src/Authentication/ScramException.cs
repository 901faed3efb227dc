/*
 * An internal exception type whose constructors each pass their arguments unchanged to Exception,
 * adding no fields or behavior of its own.
 */
using System;
using System.Runtime.Serialization;

namespace Braretix.Network.Data.Rest.Authentication
{
    class ScramException : Exception
    {
        public ScramException()
        {
        }

        public ScramException(string message) : base(message)
        {
        }

        public ScramException(string message, Exception innerException) : base(message, innerException)
        {
        }

        /// <summary>
        /// Rebuilds the exception from SerializationInfo during runtime deserialization.
        /// </summary>
        protected ScramException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
