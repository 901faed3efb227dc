using System.Text;

namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// Information needed to create a simple REST body.
    /// </summary>
    public class SimpleBodyCreationInfo : IRequestBodyCreationInfo
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SimpleBodyCreationInfo" /> class.
        /// </summary>
        /// <param name="data">The body's data. It can be either a string or a binary file abstraction.</param>
        /// <param name="encoding">The encoding of the data.</param>
        public SimpleBodyCreationInfo(object data, Enumerations.BodyType encoding)
        {
            // The encoding decides the request type: only XmlString and JsonString are accepted by
            // the generic factory.
            Data = data;
            this.Encoding = encoding;
        }

        /// <summary>
        /// Gets or sets the body's data.
        /// </summary>
        public object Data { get; set; }

        /// <summary>
        /// Gets or sets the body's encoding.
        /// </summary>
        public Enumerations.BodyType Encoding { get; set; }
    }
}
