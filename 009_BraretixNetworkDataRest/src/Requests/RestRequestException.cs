using System;
using RestSharp;
using System.Runtime.Serialization;


namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// Request-related exception that holds reference to the request and its response.
    /// </summary>
    public class RestRequestException : Exception
    {
        private IRestResponse m_Response;

        /// <summary>
        /// Gets the HTTP method that was used to perform the request.
        /// </summary>
        public Method HttpMethod
        {
            // Throws NullReferenceException when the exception was built without a response.
            get
            {
                return m_Response.Request.Method;
            }
        }

        /// <summary>
        /// Gets the URI of the resource being accessed.
        /// </summary>
        public string Resource
        {
            get
            {
                return m_Response.Request.Resource;
            }
        }

        /// <summary>
        /// Gets the response received.
        /// </summary>
        public IRestResponse Response
        {
            get
            {
                return m_Response;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RestRequestException"/> class.
        /// </summary>
        public RestRequestException()
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RestRequestException"/> class.
        /// </summary>
        /// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"/> that holds the serialized object data about the exception being thrown.</param>
        /// <param name="context">The <see cref="T:System.Runtime.Serialization.StreamingContext"/> that contains contextual information about the source or destination.</param>
        /// <exception cref="T:System.ArgumentNullException">The <paramref name="info"/> parameter is null. </exception>
        /// <exception cref="T:System.Runtime.Serialization.SerializationException">The class name is null or <see cref="P:System.Exception.HResult"/> is zero (0). </exception>
        public RestRequestException(SerializationInfo info, StreamingContext context) : base(info, context)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RestRequestException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public RestRequestException(string message)
            : this(message, null, null)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RestRequestException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="response">The response.</param>
        public RestRequestException(string message, IRestResponse response)
            : this(message, response, null)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RestRequestException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="response">The response.</param>
        /// <param name="innerException">The inner exception.</param>
        public RestRequestException(string message, IRestResponse response, Exception innerException)
            : base(message, innerException)
        {
            // May be null; the message-only and serialization constructors leave it null, so
            // HttpMethod and Resource cannot be used in that case.
            m_Response = response;
        }
    }
}
