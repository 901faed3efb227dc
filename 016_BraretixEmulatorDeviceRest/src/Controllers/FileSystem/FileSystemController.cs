/*
 * Exposes the emulated device's file system over HTTP under api/rest/v1/files, passing all storage
 * work to the injected IFileSystemService. GET either streams a file as binary or returns the file
 * or folder tree in the format chosen by the encode query value. POST accepts multipart uploads,
 * which are first saved to a temporary folder and then written or moved to the target path, and
 * DELETE removes one item. The DTO classes write their own XML so that delete-multiple can read a
 * list of Path elements and answer partial failures with a Multistatus body of Response elements.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;
using System.Web.Http;
using System.Xml.Serialization;
using Braretix.Emulator.Device.Model.FileSystem;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;

namespace Braretix.Emulator.Device.Rest.Controllers.FileSystem
{
    /// <summary>
    /// Describes one path that could not be deleted; DeleteMultiple fills it with status and error
    /// code 404 and puts the exception message in both ErrorMessage and Detail.
    /// </summary>
    [DataContract(Name = "Response", Namespace = "")]
    public class DeleteFileFailureDTO : IXmlSerializable
    {
        [DataMember]
        public string Href { get; set; }

        [DataMember]
        public int Status { get; set; }

        [DataMember]
        public string Action { get; set; }

        [DataMember]
        public string ErrorMessage { get; set; }

        [DataMember]
        public int ErrorCode { get; set; }

        [DataMember]
        public string Detail { get; set; }

        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Walks forward node by node, assigns each child element whose name matches a property,
        /// and stops at the first end element the loop reaches; elements with other names set
        /// nothing.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }
                if (reader.NodeType == XmlNodeType.Element)
                {
                    if (reader.Name == "Href") Href = reader.ReadElementContentAsString();
                    else if (reader.Name == "Status") Status = reader.ReadElementContentAsInt();
                    else if (reader.Name == "Action") Action = reader.ReadElementContentAsString();
                    else if (reader.Name == "ErrorMessage") ErrorMessage = reader.ReadElementContentAsString();
                    else if (reader.Name == "ErrorCode") ErrorCode = reader.ReadElementContentAsInt();
                    else if (reader.Name == "Detail") Detail = reader.ReadElementContentAsString();
                }
            }
        }

        /// <summary>
        /// Writes its own Response wrapper, so the element appears once per failure when nested
        /// inside the Multistatus list; the integers are written with ToString.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            writer.WriteStartElement("Response");
            writer.WriteElementString("Href", Href);
            writer.WriteElementString("Status", Status.ToString());
            writer.WriteElementString("Action", Action);
            writer.WriteElementString("ErrorMessage", ErrorMessage);
            writer.WriteElementString("ErrorCode", ErrorCode.ToString());
            writer.WriteElementString("Detail", Detail);
            writer.WriteEndElement();
        }
    }

    [XmlRoot("Files")]
    public class DeleteFileMultipleContent : IXmlSerializable
    {
        public List<string> Files { get; set; }

        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Loads the whole body into an XmlDocument and collects every Path element at any depth,
        /// so
        /// &lt;Files&gt;&lt;Path&gt;a.txt&lt;/Path&gt;&lt;Path&gt;b/c.txt&lt;/Path&gt;&lt;/Files&gt;
        /// yields a.txt and b/c.txt. A body without Path elements gives an empty list rather than
        /// null.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(reader);
            Files = new List<string>();

            foreach (XmlNode node in doc.SelectNodes("/descendant::Path"))
            {
                Files.Add(node.InnerText);
            }
        }

        /// <summary>
        /// Writes only the Path elements; the Files root element comes from the XmlRoot attribute
        /// through the serializer.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            foreach (string file in Files)
            {
                writer.WriteElementString("Path", file);
            }
        }
    }

    [XmlRoot("Multistatus")]
    public class DeleteFileMultipleFailureDTO : IXmlSerializable
    {
        public List<DeleteFileFailureDTO> Failures { get; set; }

        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Treats every element it meets as the start of a failure entry and lets
        /// DeleteFileFailureDTO read that entry's children.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            Failures = new List<DeleteFileFailureDTO>();
            while (reader.Read())
            {
                if (reader.NodeType != XmlNodeType.Element)
                {
                    continue;
                }
                DeleteFileFailureDTO response = new DeleteFileFailureDTO();
                response.ReadXml(reader);
                Failures.Add(response);

            }
        }

        public void WriteXml(XmlWriter writer)
        {
            writer.WriteStartElement("Multistatus");
            foreach (DeleteFileFailureDTO dto in Failures)
            {
                dto.WriteXml(writer);
            }
            writer.WriteEndElement();
        }
    }

    [RoutePrefix("api/rest/v1/files")]
    public class FileSystemController : BaseApiController
    {
        /// <summary>
        /// Injected service that performs every read, write, move and delete; the controller only
        /// maps HTTP requests and errors onto it.
        /// </summary>
        protected IFileSystemService FileService { get; private set; }
        public FileSystemController(IFileSystemService service)
        {
            FileService = service;
        }

        [HttpGet()]
        [Route("{*path}")]
        public async Task<IHttpActionResult> GetFileSystemTree([FromUri]string path, [FromUri]string encode = "bin", [FromUri]int depth = 10)
        {
            try
            {
                // The files root (no path) is a folder: it is listed (as XML), never read as a file
                if (path == null && encode == "bin")
                    encode = "xml";

                // Binary mode streams the file at path directly, without building a tree, and a
                // missing file surfaces as FileNotFoundException, which becomes 404 below. For
                // example, GET api/rest/v1/files/logs/a.txt uses the default encode and downloads
                // logs/a.txt.
                if (encode == "bin")
                {
                    return await ReadFile(path);
                }

                // An Accept header asking for application/octet-stream forces a download even when
                // encode names a text format, but never for the root, which is a folder.
                MediaTypeWithQualityHeaderValue accept = Request.Headers.Accept?.FirstOrDefault(value => string.Equals(value.MediaType, "application/octet-stream", StringComparison.InvariantCultureIgnoreCase));
                if (accept != null && path != null)
                {
                    return await ReadFile(path);
                }

                // Otherwise the subtree is fetched down to depth levels (10 by default) and
                // serialized by encode; for example, ?encode=json on the root returns
                // GetTree(null, 10) as JSON. A result that is neither a folder nor a file gives
                // 404.
                FileSystemObject obj = FileService.GetTree(path, depth);
                if (obj is FolderObject)
                {
                    // Casting to the concrete type makes T FolderObject or FileObject, which is
                    // the type the XML serializer in GetRightFormatters is built for.
                    return GetFormattedResult(obj as FolderObject, encode);
                }
                else if (obj is FileObject)
                {
                    return GetFormattedResult(obj as FileObject, encode);
                }
                return NotFound();
            }
            catch (FileNotFoundException)
            {
                return NotFound();
            }
            catch (Exception e)
            {
                return InternalServerError(string.Format("Error occured while retreiving file start={0} encode={1} depth={2}", path, encode, depth), e);
            }
        }

        /// <summary>
        /// Opens the file through the service and passes the stream to GetReadStreamResponseAsync,
        /// which sends it as an attachment named after path.
        /// </summary>
        public Task<IHttpActionResult> ReadFile(string path)
        {
            Logger.Trace("Getting stream file " + path);
            var stream = FileService.ReadFileStream(path);
            return GetReadStreamResponseAsync(stream, path);

        }

        /// <summary>
        /// This overload serves uploads that supply startPosition: the bytes of each uploaded part
        /// are written at that offset through WriteFileAsync instead of being moved into place.
        /// </summary>
        [HttpPost()]
        [Route("{*path}")]
        public async Task<IHttpActionResult> CreateFile([FromUri]string path, [FromUri]int startPosition)
        {
            // A file for the files root comes with no path, which the binder reports as missing.
            if (!ModelState.IsValid && !string.IsNullOrEmpty(path))
            {
                return BadRequest(ModelState);
            }
            // Path.Combine rejects null, so the root is expressed as an empty string, which
            // combines to the bare upload name.
            path = path ?? string.Empty;
            try
            {
                // The provider saves each multipart file part into the temporary folder under a
                // generated local name, and FileData lists those saved parts.
                MultipartFormDataStreamProvider provider = new MultipartFormDataStreamProvider(Helper.Instance.TempFolder);
                await Request.Content.ReadAsMultipartAsync(provider);
                foreach (var file in provider.FileData)
                {
                    Logger.Debug("Reading data from file " + file.LocalFileName);
                    // The bytes are read fully into memory before the temporary file is deleted,
                    // so the delete has to stay after the read.
                    var bytes = FileService.ReadFile(file.LocalFileName);
                    await FileService.DeleteFile(file.LocalFileName);

                    Logger.Debug(string.Format("Writing data from file {0} to {1} at position {2}", file.LocalFileName, path, startPosition));
                    // The target is path joined with the cleaned upload name; for example, path
                    // logs and a part whose header names "a.txt" in quotes give logs joined with
                    // a.txt.
                    await FileService.WriteFileAsync(System.IO.Path.Combine(path, GetUploadFileName(file.Headers.ContentDisposition.FileName)), bytes, startPosition);
                }

                return Ok();
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while uploading file " + path, e);
            }
        }

        /// <summary>
        /// This overload, used when no startPosition is given, hands each saved temporary file to
        /// the service's MoveFile with path and the upload name instead of reading its bytes.
        /// </summary>
        [HttpPost()]
        [Route("{*path}")]
        public async Task<IHttpActionResult> CreateFile([FromUri]string path)
        {
            // A file for the files root comes with no path, which the binder reports as missing.
            if (!ModelState.IsValid && !string.IsNullOrEmpty(path))
            {
                return BadRequest(ModelState);
            }
            path = path ?? string.Empty;
            try
            {
                MultipartFormDataStreamProvider provider = new MultipartFormDataStreamProvider(Helper.Instance.TempFolder);
                await Request.Content.ReadAsMultipartAsync(provider);
                foreach (var file in provider.FileData)
                {
                    Logger.Debug("Parsing multipart data for file " + file.LocalFileName);
                    await FileService.MoveFile(file.LocalFileName, path, GetUploadFileName(file.Headers.ContentDisposition.FileName), true);
                }

                return Ok();
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while uploading file " + path, e);
            }
        }

        /// <summary>
        /// Content-Disposition file names often arrive in quotes, which are trimmed, and any
        /// directory part is dropped so the file goes directly under the requested path. For
        /// example, "sub/a.txt" in quotes becomes a.txt, and a null name becomes an empty string.
        /// </summary>
        private static string GetUploadFileName(string fileName)
        {
            return System.IO.Path.GetFileName((fileName ?? string.Empty).Trim('"'));
        }

        [HttpDelete()]
        [Route("{*path}")]
        public async Task<IHttpActionResult> DeleteItem([FromUri]string path)
        {
            try
            {
                // Every exception from the service, whatever its type, is logged and answered with
                // 500.
                await FileService.DeleteFile(path);
                return Ok();
            }
            catch (Exception e)
            {
                return InternalServerError("Error occured while deleting file " + path, e);
            }
        }

        /// <summary>
        /// Deletes a list of paths sent as XML and reports failures for each path instead of
        /// failing the whole request.
        /// </summary>
        [HttpPost()]
        [Route("delete-multiple")]
        public async Task<IHttpActionResult> DeleteMultiple([FromBody]DeleteFileMultipleContent content)
        {
            try
            {
                IHttpActionResult response = null;

                List<Tuple<string, Exception>> failedDeletions = new List<Tuple<string, Exception>>();
                // Select is lazy, so the deletions start only when Task.WhenAll enumerates the
                // tasks, and then they run concurrently. Each lambda catches its own exception and
                // records the path, so one failure does not stop the others.
                var tasks = content.Files.Select(async file =>
                {
                    try
                    {
                        await FileService.DeleteFile(file);
                    }
                    catch (Exception ex)
                    {
                        Helper.Instance.DefaultLogger.Error("Error occured while deleting file : " + file, ex);
                        failedDeletions.Add(Tuple.Create(file, ex));
                    }
                });

                try
                {
                    // Because each deletion catches its own errors, this catch only logs anything
                    // that still escapes and does not change the response.
                    await Task.WhenAll(tasks);
                }
                catch (Exception ex)
                {
                    Helper.Instance.DefaultLogger.Error("Error occured while deleting multiple files", ex);
                }

                // Any recorded failure yields 207 Multi-Status with one Response entry per failed
                // path; when every deletion succeeds, the answer is 204 with no body.
                if (failedDeletions.Count > 0)
                {
                    var failures = failedDeletions.Select(failure => new DeleteFileFailureDTO
                    {
                        Href = failure.Item1,
                        Status = 404,
                        Action = "delete",
                        ErrorCode = 404,
                        ErrorMessage = failure.Item2.Message,
                        Detail = failure.Item2.Message
                    });

                    // XML is chosen only when an Accept entry is exactly application/xml; anything
                    // else gives JSON.
                    string encode = Request.Headers.Accept.Any(h => h.MediaType == "application/xml") ? "xml" : "json";
                    response = GetFormattedResult(new DeleteFileMultipleFailureDTO() { Failures = failures.ToList() }, encode, (HttpStatusCode)(207));
                }
                else
                {
                    response = StatusCode(HttpStatusCode.NoContent);
                }

                return response;
            }
            catch (Exception e)
            {
                // A missing body leaves content null, and the resulting exception ends here as a
                // 500.
                return InternalServerError("Error occured while deleting multiple files", e);
            }
        }
    }
}
