/*
 * Carries the full path of a file reported by FileSystemMonitor events.
 */
namespace Braretix.Emulator.Device.Configuration
{
	public class FileSystemMonitorFileEventArgs
	{
		public string FilePath { get; private set; }

		public FileSystemMonitorFileEventArgs(string filePath)
		{
			FilePath = filePath;
		}
	}
}
