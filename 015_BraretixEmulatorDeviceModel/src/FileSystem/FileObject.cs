using System;
using System.IO;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.FileSystem
{
    /// <summary>
    /// Represents a tree file object ("File" elements)
    /// Contains information about the file such as its nae, its href, its size and 
    /// its last modification date
    /// </summary>
    [DataContract(Namespace = "")]
    [XmlRoot(ElementName = Helper.FileObjectName)]
    public class FileObject : FileSystemObject
    {
        /// <inheritdoc />
        public override string XmlRootName => Helper.FileObjectName;

        /// <summary>
        /// File size
        /// </summary>
        public long Size => (FileSystemInfo as FileInfo).Length;

        /// <summary>
        /// Last modification date
        /// </summary>
        public DateTime ModifiedOn => (FileSystemInfo as FileInfo).LastWriteTimeUtc;
        
        /// <summary>
        /// The private parameterless constructor leaves FileSystemInfo null.
        /// </summary>
        private FileObject() {}

        /// <summary>
        /// Generates a file object from a the name of an existing file
        /// </summary>
        /// <param name="path">Path of the file information to transform into an object tree</param>
        /// <param name="parent">The object that contains this file</param>
        public FileObject(string path, FileSystemObject parent) : base(new FileInfo(path), parent)
        {
        }

        /// <inheritdoc />
        public override void WriteXml(XmlWriter writer)
        {
            base.WriteXml(writer);
            writer.WriteElementString("Size", Size.ToString());
            // Uses the culture-dependent default DateTime format, so the text depends on the host
            // culture.
            writer.WriteElementString("Modified", ModifiedOn.ToString());
        }
    }
}
