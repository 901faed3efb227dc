using System.IO;
using Braretix.Emulator.Device.DeviceEmulators;
using System.Collections.Generic;
using System.Threading.Tasks;
using System;
using Braretix.Emulator.Device.Model.Services;
using Braretix.Emulator.Device.Rest;
using System.IO.Compression;
using Ninject;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Emulator.Device.Model.FileSystem;
using NLog;
using Braretix.Shared.Tools;

namespace Braretix.Emulator.Device.FileSystem
{
    /// <summary>
    /// File service.
    /// </summary>
    public class FileSystemService : EmulatorService, IFileSystemService
    {
        #region Properties

        protected virtual Logger Logger { get { return LogManager.GetLogger("FileService"); } }

        private string m_FilesRootFolder;

        /// <summary>
        /// Gets or sets the files root folder.
        /// </summary>
        public string FilesRootFolder
        {
            get { return m_FilesRootFolder; }
            set
            {
                m_FilesRootFolder = value;
                if (!Directory.Exists(m_FilesRootFolder))
                    Directory.CreateDirectory(m_FilesRootFolder);
            }
        }

        public bool ProcessingFiles { get; private set; }

        /// <summary>
        /// List of files that are handled by the emulator engine.
        /// </summary>
        private Dictionary<string, byte[]> m_VirtualFiles = new Dictionary<string, byte[]>(StringComparer.OrdinalIgnoreCase);

        #endregion

        #region Construction and Initialization

        public FileSystemService(DeviceEmulator emulator) :
            base(emulator)
        {
        }

#pragma warning disable 67
        public event DataWrittenOnFileEventDelegate DataWrittenOnFile;
#pragma warning restore 67

        #endregion

        #region Properties

        /// <summary>
        /// Checks the existence of a file
        /// </summary>
        /// <param name="path">The path</param>
        /// <returns>True if file exists.</returns>
        public bool FileExists(string path)
        {
            path = CombineWithRoot(path);
            return File.Exists(path);
        }

        /// <summary>
        /// Combines a path with the files root folder and ensures the result stays inside that folder.
        /// </summary>
        /// <param name="relativePath">The path relative to the files root folder.</param>
        /// <returns>The combined path.</returns>
        private string CombineWithRoot(string relativePath)
        {
            // Uploaded contents are buffered in the temp folder and handed over by absolute path
            if (Path.IsPathRooted(relativePath) && Path.GetFullPath(relativePath).StartsWith(Path.GetFullPath(Braretix.Emulator.Device.Rest.Helper.Instance.TempFolder) + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase))
                return relativePath;
            var combined = Path.Combine(FilesRootFolder ?? string.Empty, relativePath.TrimStart('/', '\\'));
            var root = Path.GetFullPath(string.IsNullOrEmpty(FilesRootFolder) ? "." : FilesRootFolder)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
            var fullPath = Path.GetFullPath(string.IsNullOrEmpty(combined) ? "." : combined)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
            if (!fullPath.Equals(root, StringComparison.OrdinalIgnoreCase) &&
                !fullPath.StartsWith(root + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase))
                throw new UnauthorizedAccessException("The path " + relativePath + " is outside the files root folder");
            return combined;
        }

        /// <summary>
        /// Reads the file in bytes
        /// </summary>
        /// <param name="fileName">The fileName</param>
        /// <returns>The bytes array</returns>
        public byte[] ReadFile(string fileName)
        {
            // return 'virtual' files if any
            if (m_VirtualFiles.ContainsKey(fileName.ToLower()))
                return ReadVirtualFile(fileName.ToLower());

            // relative path handling
            fileName = CombineWithRoot(fileName);

            lock (this)
            {
                return File.ReadAllBytes(fileName);
            }
        }

        /// <summary>
        /// Reads the file.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <returns>The stream.</returns>
        /// <exception cref="System.ArgumentException">The path cannot be null</exception>
        /// <exception cref="System.IO.FileNotFoundException"></exception>
        public Stream ReadFileStream(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
                throw new ArgumentException("The path cannot be null");

            // return 'virtual' files if any
            if (m_VirtualFiles.ContainsKey(fileName.ToLower()))
                return new MemoryStream(ReadVirtualFile(fileName.ToLower()));

            // relative path handling
            var path = CombineWithRoot(fileName);

            if (!File.Exists(path))
                throw new FileNotFoundException("The file " + path + " doesn't exists");


            lock (this)
            {
                // Gets a stream of the file.
                return new MemoryStream(File.ReadAllBytes(path));
            }
        }

        /// <summary>
        /// Writes the file
        /// </summary>
        /// <param name="path">The path</param>
        /// <param name="data">The data</param>
        public void WriteFile(string path, byte[] data)
        {
            path = CombineWithRoot(path);
            lock (this)
            {
                if (!Directory.Exists(Path.GetDirectoryName(path)))
                { 
                    Directory.CreateDirectory(Path.GetDirectoryName(path));
                    System.Threading.Thread.Sleep(10);
                }
                // Write the file.
                File.WriteAllBytes(path, data);
            }
        }

        /// <summary>
        /// Write the files the async way.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="data">The data.</param>
        /// <param name="startPosition">The start position.</param>
        /// <returns></returns>
        public async Task WriteFileAsync(string path, byte[] data, int startPosition)
        {
            path = CombineWithRoot(path);

            using (System.IO.FileStream stream = new FileStream(path, FileMode.Open))
            {
                // Seek the position in the file.
                stream.Seek(startPosition, SeekOrigin.Begin);

                // Write the data.
                await stream.WriteAsync(data, 0, data.Length);

                NotifyDataWrittenOnFile(path, data, startPosition);
            }
        }

        public Task MoveFile(string source, string destinationPath, string destinationFileName,
            bool overwrite)
        {
            // Check the parameters 
            if (destinationPath == null) // empty is the files root
                throw new ArgumentException("Destination path cannot be null");
            if (string.IsNullOrEmpty(destinationFileName))
                throw new ArgumentException("File destination cannot be null");

            var realfileName = destinationFileName.Trim('"');
            Logger.Debug("The file name is : " + realfileName);

            var dest = CombineWithRoot(Path.Combine(destinationPath, realfileName));

            var destDirectory = Path.GetDirectoryName(dest);
            if (!Directory.Exists(destDirectory))
            {
                Logger.Debug("Creating new destination directory " + destDirectory);
                Directory.CreateDirectory(destDirectory);
                System.Threading.Thread.Sleep(10);
            }
            Logger.Debug(string.Format("Creating file with overwrite={0}", overwrite));
            try
            {
                if (overwrite)
                {
                    Logger.Debug("Replacing file " + dest);
                    DeleteFileAndWait(dest, 10);
                }
                else if (File.Exists(dest))
                {
                    throw new IOException("File " + dest + " already exists");
                }
                File.Move(source, dest);
            }
            finally
            {
                DeleteFileAndWait(source, 10);
            }

            // check mapping and build project is needed
            if (destinationPath == "bacnet/inputConfiguration")
            {
                ProcessingFiles = true;
                // process files
                Task.Run(() => ExtractConfigurationZipFile(dest)).ContinueWith(task => ProcessingFiles = false);
            }

            return Task.FromResult<object>(null);
        }

        private void DeleteFileAndWait(string filePath, int delay)
        {
            if (File.Exists(filePath))
            {
                File.Delete(filePath);
                System.Threading.Thread.Sleep(delay);
            }
        }

        private void ExtractConfigurationZipFile(string zipFilePath)
        {
            // Keep reference for files to move temporarily.
            var mappings = new List<Tuple<string, string>>();

            //Create the extraction folder
            var extractionFolder = Path.Combine(Path.GetTempPath(), "GfxEmulator");
            extractionFolder = Path.Combine(extractionFolder, string.Format("temp_{0}_{1}_{2}_{3}_{4}_{5}_{6}", DateTime.Now.Year,
                DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second,
                DateTime.Now.Millisecond));
            ZipCompressionTools.ExtractZipFile(zipFilePath, extractionFolder);

            // Get the files to move.
            var files = Directory.GetFiles(extractionFolder, "*.*", SearchOption.AllDirectories);
            foreach (var file in files)
            {
                var relativePath =
                    file.Remove(0,
                        extractionFolder.Length)
                        .Trim('\\', '/');

                // Get the destination file.
                var destination = Path.Combine(FilesRootFolder, relativePath);

                var folderPath = Path.GetDirectoryName(destination);

                // Create the directory if needed.
                if (!Directory.Exists(folderPath))
                {
                    Directory.CreateDirectory(folderPath);
                    System.Threading.Thread.Sleep(10);
                }

                // Save this mapping.
                mappings.Add(new Tuple<string, string>(file, destination));

                // Delete the file if it exists.
                if (File.Exists(destination))
                    File.Delete(destination);
            }

            // Delete the source.
            File.Delete(zipFilePath);

            foreach (var mapping in mappings)
            {
                File.Move(mapping.Item1, mapping.Item2);
                System.Threading.Thread.Sleep(10);
            }

            Directory.Delete(extractionFolder, true);
        }

        private void NotifyDataWrittenOnFile(string path, byte[] data, int startPosition)
        {
            if (DataWrittenOnFile != null)
                DataWrittenOnFile(this, new DataWrittenEventArgs(path, data, startPosition));
        }

        /// <summary>
        /// Deletes the file
        /// </summary>
        /// <param name="path">The path</param>
        /// <returns></returns>
        public async Task DeleteFile(string path)
        {
            if (string.IsNullOrEmpty(path))
                throw new ArgumentException("The path cannot be null");
            await Task.Run(async () =>
            {
                // Delete the file.
                File.Delete(CombineWithRoot(path));
                // Add a delay after the deletion.
                await Task.Delay(10);
            });
        }

        /// <summary>
        /// Gets the content of the specified path
        /// </summary>
        /// <param name="path">The path</param>
        /// <returns>The content at this location</returns>
        public FileSystemObject GetTree(string path, int depth)
        {
            return FileSystemObject.Create(CombineWithRoot(path ?? string.Empty), path ?? string.Empty, depth);
        }

        /// <summary>
        /// Write a file that will be computed by the emulator engine (don't exist on real controller).
        /// </summary>
        /// <param name="name">Name of the file</param>
        /// <param name="data">Data of file</param>
        public void WriteVirtualFile(string name, byte[] data)
        {
            m_VirtualFiles[name] = data;
        }

        /// <summary>
        /// Reads a virtua file.
        /// </summary>
        /// <param name="name">Name of the file</param>
        public byte[] ReadVirtualFile(string name)
        {
            if (m_VirtualFiles.ContainsKey(name))
                return m_VirtualFiles[name];
            return new byte[0];
        }

        #endregion
    }
}
