using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.FileSystem
{
    /// <summary>
    /// Represents a tree folder object ("FileFolder" element)
    /// Contains information about the folder such as its name, its href,
    /// the number of elements it contains, its files and folders
    /// </summary>
    [DataContract(Namespace = "")]
    [XmlRoot(ElementName = Helper.FolderObjectName)]
    public class FolderObject : FileSystemObject
    {
        /// <inheritdoc />
        public override string XmlRootName => Helper.FolderObjectName;

        /// <summary>
        /// Number of elements this folder contains
        /// </summary>
        public int ChildrenCount => Files.Items.Count + Folders.Items.Count;

        /// <summary>
        /// List of files this folder contains
        /// </summary>
        public ListOfFileObject Files { get; private set; }

        /// <summary>
        /// List of folders this folder contains
        /// </summary>
        public ListOfFolderObject Folders { get; private set; }

        private FolderObject() { }

        /// <summary>
        /// Generates a folder object from a the name of an existing directory
        /// </summary>
        /// <param name="path">Path of the directory information to transform into an object tree</param>
        /// <param name="parent">The object that contains this folder</param>
        /// <param name="depth">How many levels of its contents are listed</param>
        public FolderObject(string path, FileSystemObject parent, int depth) : base(new DirectoryInfo(path), parent)
        {
            LoadChildren(depth);
        }

        /// <summary>
        /// Load children in this folder object.
        /// Children are files and directories which are contained in this directory.
        /// </summary>
        private void LoadChildren(int depth)
        {
            // The empty lists are set first, so a child folder that returns early still has valid,
            // countable lists.
            Folders = new ListOfFolderObject { Items = new System.Collections.Generic.List<FolderObject>() };
            Files = new ListOfFileObject { Items = new System.Collections.Generic.List<FileObject>() };

            // A folder below the depth asked for reports zero children.
            if (depth < 1)
                return;

            var dir = FileSystemInfo as DirectoryInfo;
            // Each child is created with this folder as parent, which builds the child Href, and one
            // level less to list. File system errors from enumeration propagate to the caller.
            Folders.Items = dir.GetDirectories().Select(f => new FolderObject(f.FullName, this, depth - 1)).ToList();
            Files.Items = dir.GetFiles().Select(f => new FileObject(f.FullName, this)).ToList();
        }

        /// <inheritdoc />
        public override void WriteXml(XmlWriter writer)
        {
            base.WriteXml(writer);
            writer.WriteElementString("NbFilesDir", ChildrenCount.ToString());
            // The folders are written before the files, each group inside its own list element.
            writer.WriteStartElement(Helper.FolderObjectListName);
            Folders.WriteXml(writer);
            writer.WriteEndElement();
            writer.WriteStartElement(Helper.FileObjectListName);
            Files.WriteXml(writer);
            writer.WriteEndElement();
        }
    }
}
