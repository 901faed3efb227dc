using Braretix.Network.Data.Rest.Attributes;
using RestSharp;
using System.Net;

namespace Braretix.Network.Data.Rest.Requests.V2
{
    /// <summary>
    /// Read file at given path. 
    /// Returns <see cref="HttpStatusCode.NotFound"/> if it fails to read the file.
    /// </summary>
    [Method(Method.GET)]
    [Header("Accept", "application/octet-stream")]
    [ResourcePath("{ServicePath}/files/{Path}/{FileName}")]
    [Parameter("content", "media")]
    [SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    [TimeOut("{TimeOut}")]
    [ApiVersion(2)]
    public class ReadFileRequest
    {
        /// <summary>
        /// Base path for url (ex: services/alarmo/services/alarm-management). Don't use leading or trailing /
        /// </summary>
        public string ServicePath { get; }

        /// <summary>
        /// Requested folder path. Ex: folder, folder/sub-folder, folder/sub-folder/sub-folder, ..
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// File name with extension. Ex: fileName.xml, icon-file.jpg, app.xbif, ..
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Bound to the TimeOut attribute by name, so renaming it breaks the "{TimeOut}"
        /// placeholder.
        /// </summary>
        public int TimeOut { get; set; }

        public ReadFileRequest(string servicePath)
        {
            // Only trailing slashes are trimmed, so a leading slash in the service path stays and
            // ends up in the resource path; a null service path throws here.
            ServicePath = servicePath.TrimEnd('/');
            // A timeout of -1 is the default for every request in this set; the TimeOut attribute
            // reads it through the "{TimeOut}" placeholder.
            TimeOut = -1;
        }
    }

    /// <summary>
    /// Create or update file at given path.
    /// The file data will be replaced, if it already exists.
    /// </summary>
    [Method(Method.POST)]
    [ResourcePath("{ServicePath}/files/{Path}/{FileName}")]
    [File("path", "{FileName}", "{Data}")]
    [Parameter("content", "media")]
    [Parameter("overwrite", "true")]
    [SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    [ApiVersion(2)]
    public class WriteFileRequest
    {
        /// <summary>
        /// Base path for url (ex: services/alarmo/services/alarm-management). Dont use leading or trailing /
        /// </summary>
        public string ServicePath { get; }

        /// <summary>
        /// Requested folder path. Ex: folder, folder/sub-folder, folder/sub-folder/sub-folder, ..
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// File name with extension. Ex: fileName.xml, icon-file.jpg, app.xbif, ..
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// File data to upload
        /// </summary>
        public object Data { get; set; }

        /// <summary>
        /// The class has no TimeOut attribute, so this value is never placed into the request by
        /// any attribute shown.
        /// </summary>
        public int TimeOut { get; set; }

        public WriteFileRequest(string servicePath)
        {
            // Same trimming as the read request: trailing slashes go, a leading slash stays.
            ServicePath = servicePath.TrimEnd('/');
            TimeOut = -1;
        }
    }
}
