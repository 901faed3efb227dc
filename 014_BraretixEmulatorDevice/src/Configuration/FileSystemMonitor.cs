/*
 * Watches a directory tree for files whose names match a regular expression and reports them
 * through three events. Initialize first drops the watchers under the base path. MonitorDirectory
 * then raises FileDiscovered for each matching file already present and installs one non-recursive
 * watcher per directory, recursing into subfolders. Watcher callbacks route files to change or
 * delete handling and directories to adding or dropping watchers. Changes are throttled per file,
 * and a delete is held back for a second, so a delete followed within that time by a create or
 * change of the same path surfaces only as a change.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System.Threading.Tasks;
using System.Threading;

namespace Braretix.Emulator.Device.Configuration
{
	public class FileSystemMonitor : IDisposable
	{
		#region Private members

		private Dictionary<string, FileSystemWatcher> m_Watchers = new Dictionary<string, FileSystemWatcher>(); // keys are always lower-cased but the values keep their case
		/// <summary>
		/// Time of the last FileChanged per lower-cased path. It drives the one-second throttle and
		/// is removed when the file's deletion is reported.
		/// </summary>
		private Dictionary<string, DateTime> m_FilesLastUpdateNotification = new Dictionary<string, DateTime>();
		/// <summary>
		/// Paths that already have a deferred re-check scheduled, so repeated events inside the
		/// throttle window schedule at most one.
		/// </summary>
		private HashSet<string> m_FilesPendingUpdateNotification = new HashSet<string>();
		/// <summary>
		/// One cancellation source per path with a pending delayed delete.
		/// </summary>
		private Dictionary<string, CancellationTokenSource> m_FileDeletedEventCancellations = new Dictionary<string, CancellationTokenSource>();
		/// <summary>
		/// Milliseconds a delete is held back before FileDeleted can be raised.
		/// </summary>
		private const int MaxWaitingTimeToDeleteFile = 1000;

		#endregion

		#region Public properties

		public string BasePath { get; protected set; }
		public string FilenameFilter { get; private set; }
		public bool EnableRaisingEvents { get; set; }

		#endregion

		#region Events

		public event Action<object, FileSystemMonitorFileEventArgs> FileDiscovered;
		public event Action<object, FileSystemMonitorFileEventArgs> FileChanged;
		public event Action<object, FileSystemMonitorFileEventArgs> FileDeleted;

		#endregion

		#region Ctor, Dtor

		public FileSystemMonitor()
		{
		}

		#endregion

		#region Implementation of IDisposable

		public void Dispose()
		{
			lock (m_Watchers)
			{
				foreach (var watcher in m_Watchers)
				{
					watcher.Value.Dispose();

					watcher.Value.Changed -= OnFileSystemWatcherEvent;
					watcher.Value.Created -= OnFileSystemWatcherEvent;
					watcher.Value.Deleted -= OnFileSystemWatcherEvent;
					watcher.Value.Renamed -= OnFileSystemWatcherRenamed;
				}
				m_Watchers.Clear();
			}
		}

		#endregion

		// BasePath and FilenameFilter can be change at runtime as long as this class is not using by any other service
		public void Initialize(string basePath, string filenameFilter)
		{
			BasePath = basePath;
			FilenameFilter = filenameFilter;
			// Removing the new base and its subtree first keeps MonitorDirectory's already-watched
			// check from returning early, so those files are discovered again.
			RemoveDirectory(BasePath);
			MonitorDirectory(basePath);
		}

		// Methods

		#region Private methods

		private void MonitorDirectory(string path)  // Recursive
		{
			// Paths are compared lower-cased, so spellings that differ only in case share one
			// watcher.
			string pathId = path.ToLower();

			lock (m_Watchers)
			{
				if (m_Watchers.ContainsKey(pathId))
				{
					return;
				}
			}

			foreach (string file in Directory.GetFiles(path, "*.*", SearchOption.TopDirectoryOnly))
			{
				// FilenameFilter is a regular expression tested against the bare file name.
				// Without anchors, any substring match counts.
				if (Regex.IsMatch(Path.GetFileName(file), FilenameFilter))
				{
					// We should initialize all files manually!
					OnFileDiscovered(new FileSystemMonitorFileEventArgs(file));
				}
			}

			// Recursive part
			lock (m_Watchers)
			{
				FileSystemWatcher watcher = new FileSystemWatcher(path, "*.*");
				// DirectoryName is included so that new or removed subfolders raise events, which
				// HandleDirectoryChanged turns into watchers being added or dropped.
				watcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite;

				watcher.Changed += OnFileSystemWatcherEvent;
				watcher.Created += OnFileSystemWatcherEvent;
				watcher.Deleted += OnFileSystemWatcherEvent;
				watcher.Renamed += OnFileSystemWatcherRenamed;

				watcher.IncludeSubdirectories = false;
				watcher.EnableRaisingEvents = true;

				m_Watchers[pathId] = watcher;

				// The recursion runs while holding m_Watchers. C# locks are reentrant on the same
				// thread, so the nested calls do not block.
				foreach (string childPath in Directory.GetDirectories(path))
				{
					MonitorDirectory(childPath);
				}
			}
		}

		private void RemoveDirectory(string path)  // Non recursive
		{
			string lowerPath = path.ToLower();
			// The trailing separator limits matches to real children. For example, "c:\data\"
			// matches "c:\data\sub" but not the sibling "c:\data2".
			string childPrefix = lowerPath.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
			var watchersToRemove = new List<string>();

			lock (m_Watchers)
			{
				foreach (var data in m_Watchers)
				{
					if (data.Key == lowerPath || data.Key.StartsWith(childPrefix))
					{
						watchersToRemove.Add(data.Key);
					}
				}

				foreach (var watcherId in watchersToRemove)
				{
					m_Watchers[watcherId].Dispose();
					m_Watchers[watcherId].Changed -= OnFileSystemWatcherEvent;
					m_Watchers[watcherId].Created -= OnFileSystemWatcherEvent;
					m_Watchers[watcherId].Deleted -= OnFileSystemWatcherEvent;
					m_Watchers[watcherId].Renamed -= OnFileSystemWatcherRenamed;
					m_Watchers.Remove(watcherId);
				}
			}
		}

		private void OnFileSystemWatcherEvent(object sender, FileSystemEventArgs e)
		{
			// A deleted path no longer exists, so the extension test decides its kind. A deleted
			// "a.xml" goes the file route, while a deleted folder with no dot in its name goes the
			// directory route.
			if (File.Exists(e.FullPath) || Path.HasExtension(e.FullPath))
			{
				HandleFileChanged(e);
			}
			else
			{
				HandleDirectoryChanged(e);
			}

			
		}

		private void OnFileSystemWatcherRenamed(object sender, RenamedEventArgs e)
		{
			// A rename becomes a delete of the old path followed by a create of the new one, and
			// both pass through the usual checks.
			OnFileSystemWatcherEvent(sender, new FileSystemEventArgs(WatcherChangeTypes.Deleted, Path.GetDirectoryName(e.OldFullPath), Path.GetFileName(e.OldFullPath)));
			OnFileSystemWatcherEvent(sender, new FileSystemEventArgs(WatcherChangeTypes.Created, Path.GetDirectoryName(e.FullPath), Path.GetFileName(e.FullPath)));
		}

		private void HandleDirectoryChanged(FileSystemEventArgs e)
		{
			if (e.ChangeType == WatcherChangeTypes.Changed || e.ChangeType == WatcherChangeTypes.Created)
			{
				// Changed also reaches here. For a directory that is already watched,
				// MonitorDirectory returns at once.
				MonitorDirectory(e.FullPath);
			}
			else if (e.ChangeType == WatcherChangeTypes.Deleted)
			{
				RemoveDirectory(e.FullPath);
			}
		}

		private void HandleFileChanged(FileSystemEventArgs e)
		{
			if (Regex.IsMatch(Path.GetFileName(e.FullPath), FilenameFilter))
			{
				if (e.ChangeType == WatcherChangeTypes.Changed || e.ChangeType == WatcherChangeTypes.Created)
				{
					OnFileChangeDetected(new FileSystemMonitorFileEventArgs(e.FullPath));
				}
				else if (e.ChangeType == WatcherChangeTypes.Deleted)
				{
					DelayFileDeletedEventAsync(new FileSystemMonitorFileEventArgs(e.FullPath), MaxWaitingTimeToDeleteFile);
				}
			}
		}

		private void OnFileDiscovered(FileSystemMonitorFileEventArgs e)
		{
			if (EnableRaisingEvents)
			{
				FileDiscovered?.Invoke(this, e);
			}
		}

		private void OnFileDeleted(FileSystemMonitorFileEventArgs e)
		{
			if (EnableRaisingEvents)
			{
				FileDeleted?.Invoke(this, e);
			}

			lock (m_FilesLastUpdateNotification)
			{
				if (m_FilesLastUpdateNotification.ContainsKey(e.FilePath.ToLower()))
				{
					m_FilesLastUpdateNotification.Remove(e.FilePath.ToLower());
				}
			}
		}

		private Task DelayFileDeletedEventAsync(FileSystemMonitorFileEventArgs e, int milisecondsDelay)
		{
			string filename = e.FilePath.ToLower();

			var tokenSource = new CancellationTokenSource();
			var token = tokenSource.Token;

			lock (m_FileDeletedEventCancellations)
			{
				// Any earlier pending delete for this path is cancelled before the new source is
				// registered, so only the latest delete can fire.
				CancelDelayedFileDeletedEvent(e);
				m_FileDeletedEventCancellations[filename] = tokenSource;
			}

			Task delayTask = Task.Delay(milisecondsDelay, token);
			Task task = Task.Run(() =>
			{
				try
				{
					token.ThrowIfCancellationRequested();
					// If a change cancels the token during the delay, Wait throws and
					// OnFileDeleted is skipped.
					delayTask.Wait();
					token.ThrowIfCancellationRequested();

					OnFileDeleted(e);
				}
				finally
				{
					lock (m_FileDeletedEventCancellations)
					{
						CancellationTokenSource currentTokenSource;

						// The entry is removed only if it still holds this call's source, because
						// a newer delete of the same path may have replaced it.
						if (m_FileDeletedEventCancellations.TryGetValue(filename, out currentTokenSource) && currentTokenSource == tokenSource)
						{
							m_FileDeletedEventCancellations.Remove(filename);
						}
					}
				}
			});

			task.ContinueWith((antecedent) => tokenSource.Dispose());

			return task;
		}

		private void CancelDelayedFileDeletedEvent(FileSystemMonitorFileEventArgs e)
		{
			var filename = e.FilePath.ToLower();

			lock (m_FileDeletedEventCancellations)
			{
				CancellationTokenSource token;

				m_FileDeletedEventCancellations.TryGetValue(filename, out token);
				try
				{
					token?.Cancel();
				}
				catch(Exception)
				{

				}
			}
		}

		/// <summary>
		/// Worked example of the throttle. An event at t=0 raises FileChanged at once. An event at
		/// t=0.3 schedules a re-check at about t=1.3. An event at t=0.6 is dropped because a
		/// re-check is already pending. At t=1.3, more than a second has passed since t=0, so the
		/// change is raised and the timestamp is reset.
		/// </summary>
		private void OnFileChangeDetected(FileSystemMonitorFileEventArgs e)
		{
			// Any change to the path cancels a pending delayed delete of it.
			CancelDelayedFileDeletedEvent(e);

			var raiseEvent = false;
			var raiseLater = false;
			string key = e.FilePath.ToLower();

			lock (m_FilesLastUpdateNotification)
			{
				// Notifications for one file less than a second apart are collapsed into one,
				// because a single save often raises several Changed events; a change inside that
				// second is reported once the second has passed.
				if (!m_FilesLastUpdateNotification.ContainsKey(key) ||
					DateTime.Now.Subtract(m_FilesLastUpdateNotification[key]).TotalSeconds > 1)
				{
					m_FilesLastUpdateNotification[key] = DateTime.Now;
					raiseEvent = true;
				}
				else if (m_FilesPendingUpdateNotification.Add(key))
				{
					raiseLater = true;
				}
			}

			if (raiseLater)
			{
				Task.Delay(1000).ContinueWith((antecedent) =>
				{
					lock (m_FilesLastUpdateNotification)
					{
						m_FilesPendingUpdateNotification.Remove(key);
					}
					// If the file is gone by the time of the re-check, the deferred notification
					// is dropped.
					if (File.Exists(e.FilePath))
					{
						OnFileChangeDetected(e);
					}
				});
			}

			// The timestamp was already updated, so a change made while events are off still
			// starts a throttle window.
			if (raiseEvent && EnableRaisingEvents)
			{
				FileChanged?.Invoke(this, e);
			}
		}

		#endregion // Private methods
	}
}
