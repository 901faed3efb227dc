/*
 * Models LON requests as classes whose attributes give HTTP method, resource path and API version
 * 1, with braced placeholders matching property names. Network variables are addressed by Index,
 * configuration properties by MemoryOffset, and FTP files by FileIndex plus a StartPosition.
 * Network-variable and configuration-property value paths use encode=bin, and each write sends a
 * byte array through the File attribute under the fixed name Data.
 */
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests.V1.Lon
{
    /// <summary>
    /// Unlike the value requests, this path has no protocols/lon prefix and asks for XML encoding.
    /// </summary>
    [Method(Method.GET)]
    [ResourcePath("network-variables/{Index}?encode=xml")]
    [ApiVersion(1)]
    public class RestGetNetworkVariableInformation
    {
        public int Index
        {
            get; set;
        }
        public bool FromDevice
        {
            get; set;
        }

        public RestGetNetworkVariableInformation()
        {
        }
    }


    [Method(Method.GET)]
    [ResourcePath("protocols/lon/network-variables/{Index}/value?encode=bin")]
    [ApiVersion(1)]
    public class RestReadNetworkVariableValueRequest
    {
        public int Index
        {
            get; set;
        }

        public RestReadNetworkVariableValueRequest()
        {
        }
    }

    [Method(Method.POST)]
    [ResourcePath("protocols/lon/network-variables/{Index}/value?encode=bin")]
    [File("path", "Data", "{Data}")]
    [ApiVersion(1)]
    public class RestWriteNetworkVariableValueRequest
    {
        public int Index
        {
            get;
            set;
        }
        /// <summary>
        /// Data is a byte array here, while the BACnet requests take Data as object.
        /// </summary>
        public byte[] Data { get; set; }

        public RestWriteNetworkVariableValueRequest()
        {
        }
    }


    /// <summary>
    /// Configuration properties are addressed by MemoryOffset in the path, with no protocols/lon
    /// prefix, unlike the network-variable values.
    /// </summary>
    [Method(Method.POST)]
    [ResourcePath("configuration-properties/{MemoryOffset}/value?encode=bin")]
    [File("path", "Data", "{Data}")]
    [ApiVersion(1)]
    public class RestWriteConfigurationPropertyValueRequest
    {
        public int MemoryOffset
        {
            get;
            set;
        }
        public byte[] Data { get; set; }

        public RestWriteConfigurationPropertyValueRequest()
        {
        }
    }


    /// <summary>
    /// The query uses {FromDevice}, which matches the class property FromDevice.
    /// </summary>
    [Method(Method.GET)]
    [ResourcePath("configuration-properties/{MemoryOffset}/value?from-device={FromDevice}&encode=bin")]
    [ApiVersion(1)]
    public class RestReadConfigurationPropertyValueRequest
    {
        public int MemoryOffset
        {
            get;
            set;
        }
        public bool FromDevice { get; set; }

        public RestReadConfigurationPropertyValueRequest()
        {
        }
    }


    /// <summary>
    /// The path has no slash between files and the index, so FileIndex 3 yields files3.
    /// </summary>
    [Method(Method.POST)]
    [ResourcePath("protocols/lon/ftp/files{FileIndex}?startposition={StartPosition}")]
    [File("path", "Data", "{Data}")]
    [SupportedHttpStatusCode(System.Net.HttpStatusCode.NotFound)]
    [ApiVersion(1)]
    public class RestWriteFtpFileRequest
    {
        public int FileIndex { get; set; }
        public int StartPosition { get; set; }
        public byte[] Data { get; set; }

        public RestWriteFtpFileRequest()
        {
        }
    }

    /// <summary>
    /// The read adds Length to the write's query, and both list NotFound as a supported status
    /// code.
    /// </summary>
    [Method(Method.GET)]
    [ResourcePath("protocols/lon/ftp/files{FileIndex}?startposition={StartPosition}&length={Length}")]
    [SupportedHttpStatusCode(System.Net.HttpStatusCode.NotFound)]
    [ApiVersion(1)]
    public class RestReadFtpFileRequest
    {
        public int FileIndex { get; set; }
        public int StartPosition { get; set; }
        public int Length { get; set; }

        public RestReadFtpFileRequest()
        {
        }
    }
}
