using Braretix.Emulator.Device.Model.FileSystem;
using System;
using System.IO;
using System.Threading.Tasks;

namespace Braretix.Emulator.Device.Model.Services.FileSystem
{
    /// <summary>
    /// A Delegate to handles a data written event
    /// </summary>
    /// <param name="sender">Class related with the event.</param>
    /// <param name="args">Class containing any event arguments.</param>
    public delegate void DataWrittenOnFileEventDelegate(object sender, DataWrittenEventArgs args);

    /// <summary>
    /// File system service
    /// </summary>
    public interface IFileSystemService : IEmulatorService
    {
        /// <summary>
        /// Indicates if the file service is still processing data.
        /// </summary>
        bool ProcessingFiles { get; }

        /// <summary>
        /// An event that will be invoked when one or more data are written on a file.
        /// </summary>
        event DataWrittenOnFileEventDelegate DataWrittenOnFile;

        /// <summary>
        /// Indicates if file exists on the emulator
        /// </summary>
        /// <param name="path">Path of the file</param>
        /// <returns>True if it exists</returns>
        bool FileExists(string path);

        /// <summary>
        /// Read data from file
        /// </summary>
        /// <param name="path">Path of the file to read data from</param>
        /// <returns>Retreived data</returns>
        byte[] ReadFile(string path);

        /// <summary>
        /// Writes data to a file
        /// </summary>
        /// <param name="path">Path of the file to write to</param>
        /// <param name="data">Data to write</param>
        void WriteFile(string path, byte[] data);

        ///<summary>
        /// Writes data to a file asynchrously
        /// </summary>
        /// <param name="path">Path of the file to write to.</param>
        /// <param name="data">Data to write.</param>
        /// <param name="startPosition">Where should it start?</param>
        Task WriteFileAsync(string path, byte[] data, int startPosition);

        /// <summary>
        /// Read data from a file
        /// </summary>
        /// <param name="fileName">File to read data from.</param>
        /// <returns>A stream containing the data.</returns>
        Stream ReadFileStream(string fileName);

        /// <summary>
        /// Moves a file from a repository to another
        /// </summary>
        /// <param name="source">First path of the file, including the current name</param>
        /// <param name="destinationPath">Destination path</param>
        /// <param name="destinationFilename">Destination filename</param>
        /// <param name="overwrite">Indicates if destination should be overwritten</param>
        Task MoveFile(string source, string destinationPath, string destinationFileName, bool overwrite);

        /// <summary>
        /// Delete a file
        /// </summary>
        /// <param name="path">File path to delete</param>
        Task DeleteFile(string fileName);

        /// <summary>
        /// Generates a tree of the FileInfo or DirectoryInfo at a specified path
        /// </summary>
        /// <param name="path">Path of the file / directory</param>
        /// <param name="depth">How many levels of a folder's contents are listed</param>
        /// <returns>A <see cref="FileObject"/> or <see cref="FolderObject"/> depending of the path</returns>
        FileSystemObject GetTree(string path, int depth);
    }
}
