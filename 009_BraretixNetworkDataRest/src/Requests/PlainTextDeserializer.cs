/*
 * Turns a response into an object by converting its raw Content text to the target type with
 * Convert.ChangeType, so it suits string or simple convertible targets rather than structured XML.
 */
using System;
using RestSharp;
using RestSharp.Deserializers;
using RestSharp.Serialization;
using RestSharp.Serialization.Xml;


namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// A simple deserializer to convert a text response into its object form.
    /// </summary>
    public class PlainTextDeserializer : IXmlDeserializer
    {
        #region Properties.

        /// <summary>
        /// Deserialize ignores this value, the namespace and the root element below; they are only
        /// held for whoever sets them.
        /// </summary>
        string IXmlDeserializer.DateFormat
        {
            get { return m_DateFormat; }
            set { m_DateFormat = value; }
        }
        private string m_DateFormat;

        string IXmlDeserializer.Namespace
        {
            get { return m_Namespace; }
            set { m_Namespace = value; }
        }
        private string m_Namespace;

        string IWithRootElement.RootElement
        {
            get { return m_RootElement; }
            set { m_RootElement = value; }
        }
        private string m_RootElement;
        #endregion

        #region IDeserializer methods.

        T IDeserializer.Deserialize<T>(IRestResponse response)
        {
            // Text that cannot be parsed as T, such as "abc" for int, makes ChangeType throw
            // FormatException; a string T receives the content as is.
            return (T)Convert.ChangeType(response.Content, typeof(T));
        }
        #endregion
    }
}
