using System;

namespace Braretix.Network.Data.Rest.Attributes
{
    /// <summary>
    /// Defines a HTTP header that must be sent in a request.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class HeaderAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the name of the header.
        /// </summary>
        public string Name
        {
            // Any header already present with this name, including the Authorization header added
            // by the factory, is removed before this one is added.
            get { return m_Name; }
            set { m_Name = value; }
        }
        private string m_Name;

        /// <summary>
        /// Gets or sets the value of the header.
        /// </summary>
        public string Value
        {
            // Braced names are replaced with property values of the request object, for example
            // "{Authorization}" becomes that property's value.
            get { return m_Value; }
            set { m_Value = value; }
        }
        private string m_Value;

        /// <summary>
        /// Initializes a new instance of the <see cref="HeaderAttribute"/> class.
        /// </summary>
        /// <param name="name">The name of the header.</param>
        /// <param name="value">The value of the header.</param>
        public HeaderAttribute(string name, string value)
        {
            m_Name = name;
            m_Value = value;
        }
    }
}
