using System.Text;

namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// Information needed to create a REST body part.
    /// </summary>
    public class BodyPartCreationInfo
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BodyPartCreationInfo"/> class.
        /// </summary>
        /// <param name="fileName">The name of the file that will be specified in the part's
        /// <c>Content-Disposition</c> header.</param>
        /// <param name="data">The data of the part. It can be either a string or
        /// a binary file abstraction.</param>
        public BodyPartCreationInfo(string fileName, object data)
            : this(string.Empty, fileName, data, string.Empty, Enumerations.BodyType.NotDefined)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BodyPartCreationInfo" /> class.
        /// </summary>
        /// <param name="name">The name of the part.</param>
        /// <param name="fileName">The name of the file that will be specified in the part's
        /// <c>Content-Disposition</c> header.</param>
        /// <param name="data">The data of the part. It can be either a string or
        /// a binary file abstraction.</param>
        public BodyPartCreationInfo(string name, string fileName, object data)
            : this(name, fileName, data, string.Empty, Enumerations.BodyType.NotDefined)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BodyPartCreationInfo" /> class.
        /// </summary>
        /// <param name="name">The name of the part.</param>
        /// <param name="fileName">The name of the file that will be specified in the part's
        /// <c>Content-Disposition</c> header.</param>
        /// <param name="data">The data of the part. It can be either a string or
        /// a binary file abstraction.</param>
        /// <param name="contentType">The content-type to be used for this part.</param>
        public BodyPartCreationInfo(string name, string fileName, object data, string contentType)
            : this(name, fileName, data, contentType, Enumerations.BodyType.NotDefined)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BodyPartCreationInfo" /> class.
        /// </summary>
        /// <param name="name">The name of the part.</param>
        /// <param name="fileName">The name of the file that will be specified in the part's
        /// <c>Content-Disposition</c> header.</param>
        /// <param name="data">The data of the part. It can be either a string or
        /// a binary file abstraction.</param>
        /// <param name="contentType">The content-type to be used for this part.</param>
        /// <param name="encoding">The encoding of this part.</param>
        public BodyPartCreationInfo(string name, string fileName, object data, string contentType, Enumerations.BodyType encoding)
        {
            // The shorter constructors pass an empty name, an empty content type and
            // BodyType.NotDefined.
            Name = name;
            FileName = fileName;
            Data = data;
            ContentType = contentType;
            Encoding = encoding;
        }

        /// <summary>
        /// Gets or sets the part's name.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the part's file name. This is the name of the file that will
        /// end up being specified in the part's <c>Content-Disposition</c> header.
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Gets or sets the part's data.
        /// </summary>
        public object Data { get; set; }

        /// <summary>
        /// Gets or sets the part's type.<see href="https://tools.ietf.org/html/rfc7231#section-3.1.1.5"/>.
        /// </summary>
        public string ContentType { get; set; }

        /// <summary>
        /// Gets or sets the part's data encoding.
        /// </summary>
        public Enumerations.BodyType Encoding { get; set; }
    }
}
