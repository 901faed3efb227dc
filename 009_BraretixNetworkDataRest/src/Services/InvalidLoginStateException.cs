/*
 * An AuthenticationException subtype for an invalid login state, with the usual four constructors
 * (none, message, message with inner exception, and the protected serialization one), each passing
 * its arguments to the base.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Authentication;

namespace Braretix.Network.Data.Rest.Services
{
    public class InvalidLoginStateException
        : AuthenticationException
    {
        public InvalidLoginStateException()
        {
        }

        public InvalidLoginStateException(string message)
            : base(message)
        {
        }

        public InvalidLoginStateException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected InvalidLoginStateException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
