/*
 * Posts PropertyReferencesXml as an application/xml body to the BACnet read-property-multiple
 * resource, asking for an XML-encoded reply.
 */
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Enumerations;

namespace Braretix.Network.Data.Rest.Requests
{
    [Method(Method.POST)]
    [Body("PropertyReferencesXml", BodyType.XmlString)]
    [ResourcePath("protocols/bacnet/local/objects/read-property-multiple?encode=xml")]
    [TimeOut("{TimeOut}")]
    public class RestReadPropertyMultipleRequest
    {
        public string PropertyReferencesXml
        { get; set; }

        /// <summary>
        /// No constructor sets -1 here, so an unset TimeOut of 0 reaches the factory and is applied
        /// as the timeout.
        /// </summary>
        public int TimeOut
        {
            get;
            set;
        }
    }
}
