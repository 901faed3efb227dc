/*
 * Describes a DELETE of files/{Path}, with Path copied unescaped into the resource and an optional
 * timeout.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;
using System.Net;


namespace Braretix.Network.Data.Rest.Requests
{
    [SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    [Method(Method.DELETE)]
    [ResourcePath("files/{Path}")]
    [TimeOut("{TimeOut}")]
    public class DeleteFileRequest
    {
        public string Path
        {
            get;
            set;
        }

        public int TimeOut
        {
            get;
            set;
        }

        public DeleteFileRequest()
        {
            // Default -1 leaves the request timeout unchanged.
            TimeOut = -1;
        }
    }
}
