using System;

namespace Braretix.Network.Data.Rest.Attributes
{
    /// <summary>
    /// Defines a parameter to be sent in a REST request.
    /// Parameters are sent as URL get arguments.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class ParameterAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the name of the parameter.
        /// </summary>
        public string Name
        {
            // Always sent as a query-string parameter, whatever the HTTP method is.
            get { return m_Name; }
            set { m_Name = value; }
        }
        private string m_Name;

        /// <summary>
        /// Gets or sets the value of the parameter.
        /// </summary>
        public string Value
        {
            // Placeholders such as "{Depth}" are expanded from the request object; a null property
            // yields an empty string.
            get { return m_Value; }
            set { m_Value = value; }
        }
        private string m_Value;

        /// <summary>
        /// Initializes a new instance of the <see cref="ParameterAttribute"/> class.
        /// </summary>
        /// <param name="name">The name of the parameter.</param>
        /// <param name="value">The value of the parameter.</param>
        public ParameterAttribute(string name, string value)
        {
            m_Name = name;
            m_Value = value;
        }
    }
}
