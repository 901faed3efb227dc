/*
 * Bundles the client, resource object, request and response of a failed REST call for an error
 * handler. The constructor sets all four once, and the two string properties are computed from
 * Request and Client on every read.
 */
using Braretix.Network.Data.Rest.Requests;

namespace Braretix.Network.Data.Rest.Services
{
    public class RestRequestError
    {
        public RestSharp.RestClient Client
        {
            get;
            private set;
        }

        public object Resource
        {
            get;
            private set;
        }

        public RestSharp.IRestRequest Request
        {
            get;
            private set;
        }

        public RestSharp.IRestResponse Response
        {
            get;
            private set;
        }

        public string RequestMehodAsString
        {
            get
            {
                // Enum.GetName on the method's own enum type gives the member name, such as GET or
                // POST.
                return System.Enum.GetName(Request.Method.GetType(), Request.Method);
            }
        }

        public string RequestUriAsString
        {
            get
            {
                // BuildUri joins the client's base URL with the request's resource into the full
                // absolute URI shown in error messages.
                return Client.BuildUri(Request).AbsoluteUri;
            }
        }

        public RestRequestError(RestSharp.RestClient client, object resource, RestSharp.IRestRequest request, RestSharp.IRestResponse response)
        {
            Client = client;
            Resource = resource;
            Request = request;
            Response = response;
        }
    }
}
