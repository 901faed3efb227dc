/*
 * Declares an internal exception type that adds no state or behaviour of its own, and each
 * constructor passes its arguments straight to the matching Exception constructor.
 */
using System;

namespace Braretix.Network.Data.Rest.Authentication
{
	internal class AuthenticationServiceUnavailableException : Exception
	{
		public AuthenticationServiceUnavailableException() : base() { }
		public AuthenticationServiceUnavailableException(string message) : base(message) { }
		public AuthenticationServiceUnavailableException(string message, Exception innerException) : base(message, innerException) { }
		/// <summary>
		/// Serialization constructor that restores the message and inner exception from
		/// SerializationInfo when the exception is deserialized.
		/// </summary>
		protected AuthenticationServiceUnavailableException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }
	}
}
