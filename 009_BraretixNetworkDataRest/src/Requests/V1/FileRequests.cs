using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Enumerations;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests.V1
{
    /// <summary>
    /// Delete all files/folders at given path.
    /// </summary>
    [Method(Method.POST)]
    [Body("PathsXml", BodyType.XmlString)]
    [ResourcePath("files/delete-multiple")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class DeleteFileMultipleRequest
    {
        /// <summary>
        /// Xml in the following format:
        /// <Paths> 
        ///     <Url>/folder</Url>
        /// </Paths>
        /// </summary>
        public string PathsXml { get; set; }

        /// <summary>
        /// Bound through the "{TimeOut}" placeholder on the class attribute.
        /// </summary>
        public int TimeOut { get; set; }

        public DeleteFileMultipleRequest()
        {
            TimeOut = -1;
        }
    }

    /// <summary>
    /// Change model Id on the remote device.
    /// </summary>
    [Method(Method.POST)]
    [ResourcePath("{BaseUrl}/modelType")]
    [Body("{ModelId}", BodyType.Text)]
    [TimeOut("{TimeOut}")]
    public class ChangeModelIdRequest
    {
        /// <summary>
        /// Base Url of the rest request, ex: http://192.168.1.138/rest/v1/.
        /// </summary>
        public string BaseUrl { get; set; }

        /// <summary>
        /// Sent as the plain text body; the value is not checked here.
        /// </summary>
        public string ModelId { get; set; }

        public int TimeOut { get; set; }

        /// <summary>
        /// No ApiVersion attribute is present, and BaseUrl carries the full prefix, so the request
        /// can target a device other than the one configured.
        /// </summary>
        public ChangeModelIdRequest()
        {
            TimeOut = -1;
        }
    }

    /// <summary>
    /// Delete folder/file at given path.
    /// </summary>
    [Method(Method.DELETE)]
    [ResourcePath("files/{Path}")]
    [SupportedHttpStatusCode(System.Net.HttpStatusCode.NotFound)]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class DeleteFileRequest
    {
        /// <summary>
        /// Path of the file to delete
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Defaults to -1 in the constructor, like the other requests in this file.
        /// </summary>
        public int TimeOut { get; set; }

        public DeleteFileRequest()
        {
            TimeOut = -1;
        }
    }

    /// <summary>
    /// Read device information
    /// </summary>
    [Method(Method.GET)]
    [ResourcePath("info?encode=xml&depth=2")]
    [ApiVersion(1)]
    public class InformationRequest
    {
        /// <summary>
        /// The query string is part of the resource path itself, so it gets no separate parameter.
        /// </summary>
        public InformationRequest()
        {
        }
    }

    /// <summary>
    /// Reads network topology data encoded in XML.
    /// </summary>
    [Method(Method.GET)]
    [Parameter("depth", "1000")]
    [Parameter("encode", "xml")]
    [ResourcePath("network-trees")]
    [ApiVersion(1)]
    public class GetNetworkTreeRequest
    {
        /// <summary>
        /// A depth of 1000 is passed as a parameter so the whole tree comes back in one response.
        /// </summary>
        public GetNetworkTreeRequest()
        {
        }
    }

    /// <summary>
    /// List files/folders at given path.
    /// </summary>
    [Method(Method.GET)]
    [ResourcePath("files/{Path}?encode=xml")]
    [ApiVersion(1)]
    public class ListFolderRequest
    {
        /// <summary>
        /// Requested folder path.
        /// ex: 
        /// root folder
        /// folder, folder/sub-folder, folder/sub-folder/sub-folder, ..
        /// file
        /// folder/file , folder/sub-folder/file, ..
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Path may also name a file; with no Path placeholder value set, the root folder is
        /// listed.
        /// </summary>
        public ListFolderRequest()
        {
        }
    }

    /// <summary>
    /// Read file at given path. 
    /// Returns <see cref="System.Net.HttpStatusCode.NotFound"/> if it fails to read the file.
    /// </summary>
    [Method(Method.GET)]
    [Header("Accept", "application/octet-stream")]
    [ResourcePath("files/{Path}/{FileName}")]
    [SupportedHttpStatusCode(System.Net.HttpStatusCode.NotFound)]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class ReadFileRequest
    {
        /// <summary>
        /// Requested folder path.
        /// ex: 
        /// folder
        /// folder/sub-folder
        /// folder/sub-folder/sub-folder
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// File name with extension. Ex: fileName.xml, icon-file.jpg, app.xbif, ..
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Defaults to -1; the TimeOut attribute reads it through "{TimeOut}".
        /// </summary>
        public int TimeOut { get; set; }

        public ReadFileRequest()
        {
            TimeOut = -1;
        }
    }

    /// <summary>
    /// Create or update file at given path.
    /// The file data will be replaced, if it already exists.
    /// </summary>
    [Method(Method.POST)]
    [ResourcePath("files/{Path}")]
    [File("path", "{FileName}", "{Data}")]
    [SupportedHttpStatusCode(System.Net.HttpStatusCode.NotFound)]
    [ApiVersion(1)]
    public class WriteFileRequest
    {
        /// <summary>
        /// Requested folder path.
        /// ex: 
        /// root folder
        /// folder
        /// folder/sub-folder
        /// folder/sub-folder/sub-folder
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// File name with extension. Ex: fileName.xml, icon-file.jpg, appl.bcxs, ..
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// File data to upload
        /// </summary>
        public object Data { get; set; }

        /// <summary>
        /// This class has no TimeOut attribute, so the value never reaches the request.
        /// </summary>
        public int TimeOut { get; set; }

        public WriteFileRequest()
        {
            TimeOut = -1;
        }
    }
}
