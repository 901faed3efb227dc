using System;


namespace Braretix.Network.Data.Rest.Attributes
{
    /// <summary>
    /// Defines the path of the resource accessed by a REST request.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class ResourcePathAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the URI of the resource being accesssed.
        /// </summary>
        public string Resource
        {
            // Relative to the client's base URL, with {Property} placeholders expanded; a query
            // string may be written directly into it.
            get { return m_Resource; }
            set { m_Resource = value; }
        }
        private string m_Resource;

        /// <summary>
        /// Initializes a new instance of the <see cref="ResourcePathAttribute"/> class.
        /// </summary>
        /// <param name="resource">The URI of the resource being accessed.</param>
        public ResourcePathAttribute(string resource)
        {
            m_Resource = resource;
        }
    }
}
