using RestSharp;
using Braretix.Network.Data.Rest.Attributes;


namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// A POST with no body, sent to whatever path the caller supplies.
    /// </summary>
    [TimeOut("{TimeOut}")]
    [Method(Method.POST)]
    [ResourcePath("{ResourcePath}")]
    public class GenericPostRequest
    {
        public string ResourcePath
        {
            get;
            set;
        }

        public int TimeOut
        {
            get;
            set;
        }

        public GenericPostRequest()
        {
            // A value of -1 keeps the default timeout.
            TimeOut = -1;
        }
    }
}
