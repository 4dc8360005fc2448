/*
 * Watches one file path through an inner FileSystemWatcher. Change, create and delete events go to
 * one callback, and rename events go to an optional second one. The constructor only stores the
 * path and callbacks. Start splits the path into a directory and a file-name filter, applies
 * NotifyFilters, hooks the handlers and enables events. Dispose turns events off, unhooks the
 * handlers and disposes the inner watcher, guarded by a flag so it runs once.
 */
using System;
using System.IO;
using S = System.Security.Permissions;

namespace LANNONOR.FileSystemWatcher
{
    public class Watcher : IDisposable
    {
        private OnChangedDelegate changedCallback;
        private OnRenamedDelegate renamedCallback;
        private System.IO.FileSystemWatcher _Watcher;
        private bool disposed;

        public string FileName;

        public System.IO.FileSystemWatcher FileSystemWatcher { get => _Watcher; }
        /// <summary>
        /// Read only in Start, so a change made after Start does not reach the running watcher.
        /// </summary>
        public NotifyFilters NotifyFilters { get; set; } = NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite | NotifyFilters.LastAccess;

        public delegate void OnChangedDelegate(FileSystemEventArgs e);
        public delegate void OnRenamedDelegate(RenamedEventArgs e);

        public Watcher(string FileName, OnChangedDelegate OnChanged, OnRenamedDelegate OnRenamed = null)
        {
            this.FileName = FileName;
            changedCallback = OnChanged;
            renamedCallback = OnRenamed;
            _Watcher = new System.IO.FileSystemWatcher();
        }

        ~Watcher()
        {
            _Watcher.Dispose();
            Dispose();
        }

        #region Start
        [S.PermissionSet(S.SecurityAction.Demand, Name = "FullTrust")]
        public void Start()
        {
            // For example, "C:\logs\app.txt" gives the filter "app.txt" and the path "C:\logs", so
            // only that file in that directory raises events.
            _Watcher.Filter = Path.GetFileName(FileName);
            _Watcher.Path = Path.GetDirectoryName(FileName);
            _Watcher.NotifyFilter = NotifyFilters;

            _Watcher.Changed += new FileSystemEventHandler(OnChanged);
            _Watcher.Created += new FileSystemEventHandler(OnChanged);
            _Watcher.Deleted += new FileSystemEventHandler(OnChanged);
            _Watcher.Renamed += new RenamedEventHandler(OnRenamed);

            _Watcher.EnableRaisingEvents = true;
        }
        #endregion

        private void OnChanged(object sender, FileSystemEventArgs e)
        {
            // When no callback was given, the event is dropped.
            changedCallback?.Invoke(e);
        }

        private void OnRenamed(object sender, RenamedEventArgs e)
        {
            renamedCallback?.Invoke(e);
        }

        #region Implement IDisposable
        public void Dispose()
        {
            if (!disposed)
            {
                // Set before the teardown, so repeat calls do nothing.
                disposed = true;
                this.FileSystemWatcher.EnableRaisingEvents = false;
                // A new delegate for the same method and instance compares equal, so this removes
                // the handler that Start added.
                _Watcher.Changed -= new FileSystemEventHandler(OnChanged);
                _Watcher.Created -= new FileSystemEventHandler(OnChanged);
                _Watcher.Deleted -= new FileSystemEventHandler(OnChanged);
                _Watcher.Renamed -= new RenamedEventHandler(OnRenamed);
                FileSystemWatcher.Dispose();
            }
        }
        #endregion
    }
}
