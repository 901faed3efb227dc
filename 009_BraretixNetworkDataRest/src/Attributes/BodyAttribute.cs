using System;
using Braretix.Network.Data.Rest.Enumerations;


namespace Braretix.Network.Data.Rest.Attributes
{
    /// <summary>
    /// Defines a body to be sent during a REST request.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class BodyAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the name of the object containing the body.
        /// </summary>
        public string BodyObjectName
        {
            // Read by RestRequestFactory.AddBody, which trims braces and then looks up a property
            // by this name, so both "BodyXml" and "{BodyXml}" resolve to the same property.
            get { return m_BodyObjectName; }
            set { m_BodyObjectName = value; }
        }
        private string m_BodyObjectName;

        /// <summary>
        /// Gets or sets the type of the body.
        /// </summary>
        public BodyType BodyType
        {
            get { return m_BodyType; }
            set { m_BodyType = value; }
        }
        /// <summary>
        /// XML object encoding is the default only when the setter is used on its own; the
        /// constructor always overwrites it.
        /// </summary>
        private BodyType m_BodyType = BodyType.EncodeObjectInXml;

        /// <summary>
        /// Initializes a new instance of the <see cref="BodyAttribute"/> class.
        /// </summary>
        /// <param name="obj">The name of the object containing the body.</param>
        /// <param name="bodyType">The type of the body.</param>
        public BodyAttribute(string obj, BodyType bodyType)
        {
            m_BodyObjectName = obj;
            m_BodyType = bodyType;
        }
    }
}
