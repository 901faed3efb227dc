/*
 * Extends the WriteFileRequest upload, reusing its Path, FileName, Data and TimeOut, and adds a
 * startPosition parameter taken from StartPosition.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;
using System.Net;

namespace Braretix.Network.Data.Rest.Requests.V1.Bacnet
{
    [Method(Method.POST)]
    [ResourcePath("files/{Path}")]
    [File("path", "{FileName}", "{Data}")]
    [SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    [Parameter("startPosition", "{StartPosition}")]
    [ApiVersion(1)]
    public class WriteFileAtPositionRequest : WriteFileRequest
    {
        public int StartPosition { get; set; }
        public bool StreamAccess { get; set; }
    }
}
