using RestSharp;
using Braretix.Network.Data.Rest.Attributes;


namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// A GET of any path; the caller may include a query string in it.
    /// </summary>
    [ResourcePath("{ResourcePath}")]
    [TimeOut("{TimeOut}")]
    [Method(Method.GET)]
    public class GenericGetRequest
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

        public GenericGetRequest()
        {
            // A value of -1 keeps the default timeout.
            TimeOut = -1;
        }
    }
}
