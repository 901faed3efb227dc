/*
 * Describes a file-writing POST. Its attributes put Path into the files resource path and put
 * FileName and Data into a file part, and they list 404 as a supported reply status.
 */
using System;
using Braretix.Network.Data.Rest.Attributes;
using System.Net;

namespace Braretix.Network.Data.Rest.Requests
{
    [Method(RestSharp.Method.POST)]
    [ResourcePath("files/{Path}")]
    [File("path", "{FileName}", "{Data}")]
    [SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    public class WriteFileRequest
    {
        public String Path { get; set; }
        public String FileName { get; set; }
        public Object Data { get; set; }
        public int TimeOut { get; set; }

        public WriteFileRequest()
        {
            TimeOut = -1;
        }
    }
}
