using System;
using System.Net;


namespace Braretix.Network.Data.Rest.Attributes
{
    /// <summary>
    /// Defines a status code that is supported by a request.
    /// Some requests may succeed (in the .NET exception sense), but return a status code... and a response!
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class SupportsHttpStatusCodeAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the status code supported by a request.
        /// </summary>
        public HttpStatusCode StatusCode
        {
            // RestRequestFactory does not read this attribute, so whatever decides that a status
            // such as NotFound still yields a response must look it up on the request type itself.
            get { return m_StatusCode; }
            set { m_StatusCode = value; }
        }
        private HttpStatusCode m_StatusCode;

        /// <summary>
        /// Initializes a new instance of the <see cref="SupportsHttpStatusCodeAttribute"/> class.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        public SupportsHttpStatusCodeAttribute(HttpStatusCode statusCode)
        {
            m_StatusCode = statusCode;
        }
    }
}
