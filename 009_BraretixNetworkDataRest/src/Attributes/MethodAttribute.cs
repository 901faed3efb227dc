using System;
using RestSharp;


namespace Braretix.Network.Data.Rest.Attributes
{
    /// <summary>
    /// Defines the HTTP method to use for a REST request.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class MethodAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the HTTP method.
        /// </summary>
        public Method Method
        {
            // The factory copies this onto the RestRequest; without it the request keeps
            // RestSharp's default method.
            get { return m_Method; }
            set { m_Method = value; }
        }
        private Method m_Method;

        /// <summary>
        /// Initializes a new instance of the <see cref="MethodAttribute"/> class.
        /// </summary>
        /// <param name="method">The HTTP method to use in the request.</param>
        public MethodAttribute(Method method)
        {
            m_Method = method;
        }
    }
}
