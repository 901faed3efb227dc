/*
 * Posts PropertyReferencesXml as an application/xml body to the BACnet write-property-multiple
 * resource.
 */
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;

namespace Braretix.Network.Data.Rest.Requests
{
    [TimeOut("{TimeOut}")]
    [Method(Method.POST)]
    [Body("PropertyReferencesXml", Enumerations.BodyType.XmlString)]
    [ResourcePath("protocols/bacnet/local/objects/write-property-multiple")]
    public class RestWritePropertyMultipleRequest
    {
        public string PropertyReferencesXml
        { get; set; }

        /// <summary>
        /// With no constructor TimeOut starts at 0, not -1, so the factory sets a zero timeout.
        /// </summary>
        public int TimeOut
        {
            get;
            set;
        }
    }
}
