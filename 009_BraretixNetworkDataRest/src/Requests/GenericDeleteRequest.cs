using RestSharp;
using Braretix.Network.Data.Rest.Attributes;


namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// The whole path comes from the property, so callers can send a DELETE to any resource.
    /// </summary>
    [ResourcePath("{ResourcePath}")]
    [TimeOut("{TimeOut}")]
    [Method(Method.DELETE)]
    public class GenericDeleteRequest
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

        public GenericDeleteRequest()
        {
            // A value of -1 keeps the default timeout.
            TimeOut = -1;
        }
    }
}
