/*
 * Posts ModelId as a text/plain body to BaseUrl/modelType; the factory trims the braces from
 * {ModelId} to find the body property.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;
using Braretix.Network.Data.Rest.Enumerations;


namespace Braretix.Network.Data.Rest.Requests
{
    [Body("{ModelId}", BodyType.Text)]
    [Method(Method.POST)]
    [TimeOut("{TimeOut}")]
    [ResourcePath("{BaseUrl}/modelType")]
    public class ChangeModelIdRequest
    {
        public string BaseUrl
        { get; set; }

        public string ModelId
        {
            get;
            set;
        }

        public int TimeOut
        {
            get;
            set;
        }

        public ChangeModelIdRequest()
        {
            // -1 tells the factory to keep the request's default timeout.
            TimeOut = -1;
        }
    }
}
