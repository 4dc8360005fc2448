/*
 * Reports each complete record appended to an ADIF log file through the DataReceived event, to
 * .NET or COM clients. SetFile takes the current file length as the read offset and starts the
 * watcher. Each change then reads only the bytes past that offset, decodes them as UTF-8 and
 * passes them to ProcessNewText. That method buffers the text, splits it on the end-of-record
 * marker and keeps the trailing partial record for later. A shrink, rename or delete clears the
 * buffer and resets the offset to zero.
 */
using System;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using LANNONOR.FileSystemWatcher;

namespace LANNONOR.NewRecordWatcher
{
    /// <summary>
    /// AutoDual and the source interface let COM clients call members through dispatch and receive
    /// DataReceived through IwwCOMEvents.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual), ComSourceInterfaces(typeof(IwwCOMEvents)), Guid("67249490-C1EA-4F50-9D01-903D4C4B7292")]
    public class Watch : IDisposable
    {
        public virtual event delDataReceived DataReceived;
        public delegate void delDataReceived(string Data, int HWND);

        private string _fileName;
        private LANNONOR.FileSystemWatcher.Watcher m_Watcher;
        private System.Text.StringBuilder accumulator = new StringBuilder();
        public string EndOfRecordMarker { get; set; } = "<eor>";
        public string EndOfHeaderMarker { get; set; } = "<eoh>";

        private int _hwnd;

        /// <summary>
        /// Bytes of the file already read; zero means the next read starts at the beginning of the
        /// file, header included.
        /// </summary>
        private long endPtr;

        public Watch() { }

        public bool SetFile(string FileName, int HWND)
        {
            _fileName = FileName;
            _hwnd = HWND;
            // Starting at the current length means records already in the file are not reported; a
            // missing file starts at zero.
            endPtr = 0;

            if (File.Exists(_fileName))
            {
                FileInfo f = new FileInfo(_fileName);
                endPtr = f.Length;
            }

            m_Watcher = new Watcher(_fileName, OnChanged, OnRenamed);

            m_Watcher.NotifyFilters = NotifyFilters.LastWrite;
            m_Watcher.Start();
            return true;
        }

        private void OnChanged(FileSystemEventArgs e)
        {
                if (e.ChangeType == WatcherChangeTypes.Deleted)
                {
                    processRecord("EVENT! (deleted)\n");
                    FileDeleted();
                    return;
                }

                FileInfo f = new FileInfo(_fileName);
                long newEnd = f.Length;

                // A shorter file is treated as replaced: the offset drops to zero, so the whole
                // file is read again below and its header skipped.
                if (newEnd < endPtr)
                {
                    FileDeleted();
                }

                if (newEnd == endPtr)
                {
                    // nothing to do.
                    return;
                }

                // Everything beyond 2GB is either deleted or in memory, and I'll pretend that it doesn't exist.
                using (FileStream fs = new FileStream(_fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    fs.Seek(endPtr, System.IO.SeekOrigin.Begin);

                    int len = System.Convert.ToInt32(newEnd - endPtr);

                    var newData = new byte[len];
                    fs.Read(newData, 0, len);
                    fs.Close();

                    ProcessNewText(Encoding.UTF8.GetString(newData));
                }
                endPtr = newEnd;
        }
               
        private void OnRenamed(RenamedEventArgs e)
        {
            myDebug($"EVENT! Renamed. File: {e.FullPath} {e.ChangeType} endPtr:{endPtr}");
            FileDeleted();
        }

        private void FileDeleted()
        {
            accumulator.Clear();
            endPtr = 0;
        }

        public void ProcessNewText(string newData)
        {
            // Only text read from the start of the file holds the header; everything up to and
            // including the first end-of-header marker, matched without case, is dropped.
            if (endPtr == 0)
            {
                int hstart = newData.IndexOf(EndOfHeaderMarker, StringComparison.InvariantCultureIgnoreCase);
                if (hstart >= 0)
                {
                    newData = newData.Substring(hstart+EndOfHeaderMarker.Length);
                }
            }
            accumulator.Append(newData);

            // The marker is used as a regex pattern. Example: "A<eor>B<eor>C" splits into A, B and
            // C; A and B are sent and C stays buffered.
            String[] recs = Regex.Split(accumulator.ToString(), EndOfRecordMarker, RegexOptions.IgnoreCase);

            if (recs.Length == 1)
            {
                // found nothing - want more data!
                return;
            }

            processRecord(recs[0]);

            if (recs.Length > 2)
            {
                for (int i = 1; i < recs.Length - 1; i++)
                {
                    processRecord(recs[i]);
                }
            }

            accumulator.Clear();
            // Text that ends in a marker leaves an empty last piece, so the buffer ends up empty.
            accumulator.Append(recs[recs.Length - 1]);

        }

        /// <summary>
        /// Each record goes out on its own thread, so handlers for separate records can run at the
        /// same time and finish in any order.
        /// </summary>
        private void processRecord(string rec)
        {
            // The user may have blocked us in code when sending a message.
            // We create a new thread to send the new data so that we can
            // continue to monitor the file.

            Thread th = new Thread(new ParameterizedThreadStart(SendInterruptData));
            th.Start(rec);
        }

        public void SendInterruptData(Object Data)
        {
            DataReceived?.Invoke((string)Data, _hwnd);
        }

        private void myDebug(string s)
        {
            processRecord(s);
        }

        private bool disposedValue;
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    m_Watcher?.Dispose();
                }
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
        }
    }

    /// <summary>
    /// Dispatch interface that COM clients implement to receive each record and the window handle
    /// passed to SetFile.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("62B2C99A-0B72-45A7-986C-DC446EFAD11E")]
    public interface IwwCOMEvents
    {
        void DataReceived(string ReceivedString, int HWND);
    }
}
