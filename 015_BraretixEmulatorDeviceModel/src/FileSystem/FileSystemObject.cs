using System.IO;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.FileSystem
{
    /// <summary>
    /// Represents a file system object, which is either a <see cref="FolderObject"/> or a <see cref="FileObject"/>
    /// </summary>
    public abstract class FileSystemObject : Node
    {
        /// <summary>
        /// Wrapped system information object - either a <see cref="FileInfo"/> or a <see cref="DirectoryInfo"/>
        /// </summary>
        protected FileSystemInfo FileSystemInfo { get; private set; }

        /// <inheritdoc />
        public override string Href => Parent != null ? Parent.Href + "/" + Name : base.Href;
        
        /// <summary>
        /// Get the parent of this file system object
        /// </summary>
        public FileSystemObject Parent { get; private set; }
        
        /// <summary>
        /// Hides the default constructor
        /// </summary>
        protected FileSystemObject() { }

        /// <inheritdoc cref="FileSystemObject(FileSystemInfo, FileSystemObject)" />
        public FileSystemObject(FileSystemInfo fileSystemInfo) : this(fileSystemInfo, null) { }

        /// <summary>
        /// Generates a new FileSystemObject.
        /// </summary>
        /// <param name="fileSystemInfo">The file info represented by the new FileSystemObject</param>
        /// <param name="parent">The parent object</param>
        public FileSystemObject(FileSystemInfo fileSystemInfo, FileSystemObject parent)
        {
            FileSystemInfo = fileSystemInfo;
            // Name comes from the last path segment, so the fileSystemInfo argument must not be
            // null.
            Name = FileSystemInfo.Name;
            Parent = parent;
        }

        /// <summary>
        /// Creates a new file system object given a path
        /// </summary>
        /// <param name="path">Path of the <see cref="FileInfo"/> or <see cref="DirectoryInfo"/></param>
        /// <param name="relativePath">The path under the files route, which the root's Href names</param>
        /// <param name="depth">How many levels of a folder's contents are listed</param>
        /// <returns>A <see cref="FileSystemObject"/> object</returns>
        public static FileSystemObject Create(string path, string relativePath, int depth)
        {
            var root = CreateRoot(path, depth);
            root.Href = (Helper.BaseApiRoute + "/files/" + relativePath).TrimEnd('/');
            return root;
        }

        private static FileSystemObject CreateRoot(string path, int depth)
        {
            // Folders are checked before files. Any path that is neither throws
            // DirectoryNotFoundException, even when a file was meant.
            if (Directory.Exists(path))
            {
                return new FolderObject(path, null, depth);
            }

            if (File.Exists(path))
            {
                return new FileObject(path, null);
            }

            // Objects built here have no parent, which makes them the root of a tree.
            throw new DirectoryNotFoundException();
        }
    }
}
