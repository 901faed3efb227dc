using NLog;
using System;
using System.IO;

namespace Braretix.Emulator.Device.Rest
{
    /// <summary>
    /// Shared settings of the emulator REST host: default logger and folders
    /// </summary>
    public sealed class Helper
    {
        /// <summary>
        /// Folder the emulated devices keep their files in, one sub-folder per device model
        /// </summary>
        public static string AppDataDirectory { get; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Braretix", "Emulator");

        /// <summary>
        /// Singleton instance
        /// </summary>
        public static Helper Instance { get; private set; } = new Helper();

        /// <summary>
        /// Default logger
        /// </summary>
        public Logger DefaultLogger { get; } = LogManager.GetLogger("default");

        /// <summary>
        /// Folder the uploaded multipart contents are buffered in
        /// </summary>
        public string TempFolder { get; } = Path.Combine(Path.GetTempPath(), "BraretixEmulator");

        // private for singleton
        private Helper()
        {
            Directory.CreateDirectory(TempFolder);
        }
    }
}
