using System;


namespace Braretix.Network.Data.Rest.Attributes
{
    /// <summary>
    /// Defines a file that is sent altogether with a request.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class FileAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the name of the parameter to which the file is associated with.
        /// </summary>
        public string ParamName
        {
            // Used as the parameter name only when the data property is null; a file upload always
            // uses the fixed name "File".
            get { return m_ParamName; }
            set { m_ParamName = value; }
        }
        private string m_ParamName;

        /// <summary>
        /// Gets or sets the name of the file to send.
        /// </summary>
        public string FileName
        {
            // May hold {Property} placeholders, which are expanded against the request object
            // before use.
            get { return m_FileName; }
            set { m_FileName = value; }
        }
        private string m_FileName;

        /// <summary>
        /// Gets or sets the name of the property in the request object containing the data to send.
        /// </summary>
        public string Data
        {
            // Names a property whose value must be a byte[] or null; any other type fails the cast
            // in AddFile.
            get { return m_Data; }
            set { m_Data = value; }
        }
        private string m_Data;

        /// <summary>
        /// Initializes a new instance of the <see cref="FileAttribute"/> class.
        /// </summary>
        /// <param name="paramName">The name of the parameter to which the file is associated with.</param>
        /// <param name="fileName">The name of the file to send.</param>
        /// <param name="data">The name of the property in the request object containing the data to send.</param>
        public FileAttribute(string paramName, string fileName, string data)
        {
            m_ParamName = paramName;
            m_FileName = fileName;
            m_Data = data;
        }
    }
}
