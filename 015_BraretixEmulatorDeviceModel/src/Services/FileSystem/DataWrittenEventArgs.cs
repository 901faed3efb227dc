using System;
using System.IO;

namespace Braretix.Emulator.Device.Model.Services.FileSystem
{
    /// <summary>
    /// Represents a class containing the paths of data written on a file.
    /// </summary>
    public class DataWrittenEventArgs : EventArgs
    {
        /// <summary>
        /// The path of the file the data is being written onto.
        /// </summary>
        public FileInfo File { get; private set; }

        /// <summary>
        /// The data to be written onto the file.
        /// </summary>
        public byte[] Data { get; private set; }

        /// <summary>
        /// If any data will be copied, define where.
        /// </summary>
        public int StartPosition { get; private set; }

        /// <summary>
        /// Creates a new <see cref="DataWrittenEventArgs"/> instance.
        /// </summary>
        /// <param name="path">The path of the file the data will be written to.</param>
        /// <param name="data">The data to be written.</param>
        /// <param name="startPosition">If any data will be copied, define where should it start.</param>
        public DataWrittenEventArgs(string path, byte[] data, int startPosition)
        {
            // The path is only wrapped in a FileInfo. The file is not required to exist, but an
            // invalid path throws here.
            File = new FileInfo(path);
            // The array is kept by reference, so later changes by the caller show through in the
            // event arguments.
            Data = data;
            StartPosition = startPosition;
        }
    }
}
