using System.Collections.Generic;

namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// Information needed to create a multipart REST body.
    /// </summary>
    public class MultiPartBodyCreationInfo : IRequestBodyCreationInfo
    {
        /// <summary>
        /// Gets a list of parts that should be included into the body.
        /// </summary>
        public List<BodyPartCreationInfo> Parts { get; } = new List<BodyPartCreationInfo>();

        /// <summary>
        /// Initializes a new instance of the <see cref="MultiPartBodyCreationInfo"/> class.
        /// </summary>
        public MultiPartBodyCreationInfo()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MultiPartBodyCreationInfo"/> class.
        /// </summary>
        /// <param name="parts">A list of parts to be added to the body.</param>
        public MultiPartBodyCreationInfo(IEnumerable<BodyPartCreationInfo> parts)
        {
            // AddRange throws ArgumentNullException when parts is null.
            Parts.AddRange(parts);
        }
    }
}
