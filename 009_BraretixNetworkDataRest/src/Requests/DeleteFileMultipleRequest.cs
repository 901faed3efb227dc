/*
 * Posts the PathsXml string as an application/xml body to files/delete-multiple, with an optional
 * timeout.
 */
using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Enumerations;
using RestSharp;


namespace Braretix.Network.Data.Rest.Requests
{
    [Body("PathsXml", BodyType.XmlString)]
    [ResourcePath("files/delete-multiple")]
    [TimeOut("{TimeOut}")]
    [Method(Method.POST)]
    public class DeleteFileMultipleRequest
    {
        public string PathsXml
        { get; set; }

        public int TimeOut
        {
            get;
            set;
        }

        public DeleteFileMultipleRequest()
        {
            // -1 makes the factory skip setting a timeout; any other value is applied as is.
            TimeOut = -1;
        }
    }
}
