/*
 * Describes a GET of files/{Path}/{FileName} that asks for application/octet-stream and has an
 * optional timeout.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;
using System.Net;


namespace Braretix.Network.Data.Rest.Requests
{
    [SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    [Method(Method.GET)]
    [ResourcePath("files/{Path}/{FileName}")]
    [TimeOut("{TimeOut}")]
    [Header("Accept", "application/octet-stream")]
    public class ReadFileRequest
    {
        public string Path
        {
            get;
            set;
        }

        public string FileName
        {
            get;
            set;
        }

        public int TimeOut
        {
            get;
            set;
        }

        public ReadFileRequest()
        {
            // Default -1: the factory sets no timeout unless the caller changes this value.
            TimeOut = -1;
        }
    }
}
