/*
 * Plays a queue of WAV clips, given as file paths or as in-memory bytes, one after another through
 * DirectSound via SlimDX. At most two clips are loaded at once, in two secondary buffers, A and B,
 * used in turn. Each add calls afterAdd, which either starts an idle queue on buffer A or preloads
 * the next clip into the free buffer. A background thread per buffer then preloads the following
 * clip, waits for its buffer to stop, sleeps Spacing milliseconds and starts the other buffer with
 * its own watcher; when nothing loaded remains it calls Dump and raises OnQueueDone. wavHeader and
 * SerializeStructClass build the 16-bit mono header that AddSilence puts in front of zero-filled
 * silence clips.
 */
using System;
using System.IO;
using System.Threading;
using SlimDX.Multimedia;
using SlimDX.DirectSound;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;
using SlimDX;

namespace LANNONOR.Sound
{
    /// <summary>
    /// Packed, byte-for-byte layout of a 44-byte PCM WAV header. With the default ANSI marshaling,
    /// each char of the ByValArray fields becomes one byte, so the three tags take 4, 8 and 4 bytes
    /// and Marshal.SizeOf gives 44. The FileLength and DurationInBytes setters keep the two private
    /// length fields consistent with each other.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    struct wavHeader
    {
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] RIFF;
        uint _FileLength;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public char[] WavFormat;
        public uint ChunkSize;
        public ushort pcmCue;
        public ushort Channels;
        uint _SamplesPerSecond;
        public uint BytesPerSecond;
        public ushort Alignment;
        public ushort BitsPerSample;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public char[] DataCue;
        uint _DurationInBytes;

        public uint FileLength
        {
            get { return _FileLength + 8; }
            set
            {
                // The RIFF field holds the size of what follows it: the file less its first 8 bytes.
                _FileLength = value - 8;
                // The data then fills everything after the 44-byte header: for example, a
                // 1682-byte file stores 1674 here and 1638 data bytes.
                _DurationInBytes = value - (uint)Marshal.SizeOf(this);
            }
        }

        public uint SamplesPerSecond
        {
            get { return _SamplesPerSecond; }
            set
            {
                _SamplesPerSecond = value;
                // Uses the current Alignment, so Alignment must already be right; with the
                // defaults this gives 1024 × 2 = 2048.
                BytesPerSecond = _SamplesPerSecond * Alignment;
            }
        }

        public uint DurationInBytes
        {
            get { return _DurationInBytes; }
            set
            {
                _DurationInBytes = value;
                // Inverse of the FileLength setter: 1638 data bytes give a stored RIFF size of
                // 1638 + 44 − 8 = 1674.
                _FileLength = value + (uint)Marshal.SizeOf(this) - 8;
            }
        }

        /// <summary>
        /// The argument is never read; it only gives the struct a constructor that sets every
        /// field. The defaults describe 16-bit mono PCM at 1024 samples per second.
        /// </summary>
        public wavHeader(int dummy)
        {
            RIFF = "RIFF".ToCharArray();
            _FileLength = 0;
            WavFormat = "WAVEfmt ".ToCharArray();
            ChunkSize = 16;
            pcmCue = 1;
            Channels = 1;
            BitsPerSample = 16;
            // Bytes per sample frame: ceil(16 / 8) × 1 channel = 2. AddSilence relies on this 2
            // when sizing its data.
            Alignment = Convert.ToUInt16(Math.Ceiling(BitsPerSample / 8d) * Channels);
            _SamplesPerSecond = 1024;
            BytesPerSecond = _SamplesPerSecond * Alignment;
            DataCue = "data".ToCharArray();
            _DurationInBytes = 0;
        }
    }
    class SerializeStructClass
    {
        /// <summary>
        /// Marshals the struct into a temporary unmanaged block of its marshaled size, copies those
        /// bytes into a managed array and frees the block. The result therefore follows the
        /// StructLayout and MarshalAs attributes rather than the managed layout; for wavHeader it
        /// is the 44 header bytes in field order.
        /// </summary>
        public static byte[] SerializeStruct<T>(T aStruct) where T : struct // SERIALIZE STRUCTURE TO BYTE ARRAY
        {
            int rawsize = Marshal.SizeOf(typeof(T));
            byte[] buffer = new byte[rawsize];
            IntPtr handle = Marshal.AllocHGlobal(rawsize);
            Marshal.StructureToPtr(aStruct, handle, true);
            Marshal.Copy(handle, buffer, 0, rawsize);
            Marshal.FreeHGlobal(handle);
            return (buffer);
        }
    }

    /// <summary>
    /// One queue entry: loadNext reads from the file when FileName is set and from WaveData
    /// otherwise.
    /// </summary>
    public class ToPlay
    {
        public String FileName;
        public byte[] WaveData;
    }


    /// <summary>
    /// Events are raised on whichever thread changes the state: the caller's thread for adds, Dump
    /// and Paused, or a background end thread for clip hand-overs and queue end.
    /// </summary>
    [Guid("FD0EEF55-9A0C-4019-841F-00F1F16667F0")]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComSourceInterfaces(typeof(IwwPrireNexEvents))]
    public class PlayQueue : IDisposable
    {
        public delegate void delOnQueueDone();
        public event delOnQueueDone OnQueueDone;
        public delegate void delOnFileStart();
        public event delOnFileStart OnFileStart;
        public delegate void delOnQueueStart();
        public event delOnQueueStart OnQueueStart;
        public delegate void delOnAdd();
        /// <summary>
        /// Raised for every accepted add, before playback is started or preloaded, while the queue
        /// lock is held.
        /// </summary>
        public event delOnQueueStart OnAdd;
        public delegate void delOnStartPlaying();
        public event delOnStartPlaying OnStartPlaying;
        public delegate void delOnStopPlaying();
        public event delOnStopPlaying OnStopPlaying;

        /// <summary>
        /// Template for AddSilence, which rewrites its lengths on each call.
        /// </summary>
        wavHeader myWavHeader = new wavHeader(0);
        /// <summary>
        /// Clips waiting to be loaded; loadNext takes each one out as it copies it into a buffer.
        /// </summary>
        Queue<ToPlay> SoundQueue = new Queue<ToPlay>();
        SoundManager soundManager;
        SecondarySoundBuffer secondaryA;
        SecondarySoundBuffer secondaryB;
        /// <summary>
        /// The buffer that Volume, Pan, Mute, Paused and Skip act on; it is null when nothing is
        /// loaded.
        /// </summary>
        SecondarySoundBuffer curSecondary;
        /// <summary>
        /// Data lengths of the clips in A and B, used by Skip to jump to the last byte.
        /// </summary>
        int byteLengthA;
        int byteLengthB;
        /// <summary>
        /// Buffers loaded and not yet finished, from 0 to 2. loadNext raises it, the end threads
        /// lower it and Dump resets it to 0.
        /// </summary>
        int bufferCount;
        /// <summary>
        /// Guards bufferCount and curSecondary.
        /// </summary>
        object bufferCountLock = new object();
        AutoResetEvent NotificationEventA;
        AutoResetEvent NotificationEventB;
        /// <summary>
        /// One position per buffer, moved by loadNext to the clip's last byte, where it signals the
        /// matching AutoResetEvent.
        /// </summary>
        NotificationPosition[] NotificationPositionArrayA = new NotificationPosition[1];
        NotificationPosition[] NotificationPositionArrayB = new NotificationPosition[1];
        /// <summary>
        /// Watcher thread for each buffer. Setting the field to null or to a newer thread tells a
        /// running watcher it has been dropped, because it compares the field with itself.
        /// </summary>
        Thread EndThreadA;
        Thread EndThreadB;

        public bool HasSoundCapability 
        { 
            get 
            {
                // A collection with a single entry counts as no sound, matching the placeholder
                // that LoadPlayDevices adds in that case.
                return (this.soundManager.deviceCollection.Count > 1);
            } 
        }
        
        public class PlayDeviceInfo
        {
            public string Description;
            public string DriverGUID;
            public PlayDeviceInfo()
            {
            }
        }
        
        private ArrayList _PlayDevices = new ArrayList();
        public ArrayList PlayDevices 
        { 
            get 
            { 
                return _PlayDevices; 
            } 
        }

        int OurVolumeSetting0to100;
        public int Volume 
        { 
            get 
            { 
                return this.OurVolumeSetting0to100; 
            } 
            set 
            {
                this.OurVolumeSetting0to100 = value;
                this._Mute = false;
                // Maps 0–100 on a log curve to DirectSound attenuation in hundredths of a decibel.
                // The divisor makes 100 give ln(e) = 1, so 100 → 0 (full volume), 50 → ln(1.859) ≈
                // 0.620 → 62 → −3800, and 0 → −10000 (silent).
                double logVal;
                logVal = Math.Log(1 + (value / 58.197670686932646));
                value = Convert.ToInt32(100 * logVal);

                this._volume = (100 - value) * -100;
                lock (bufferCountLock)
                {
                    // With nothing loaded, the value waits in _volume, which loadNext and the end
                    // threads copy to each new buffer.
                    if (this.curSecondary != null)
                        this.curSecondary.Volume = _volume;
                }
            }
        }
        int _volume;
        public int Pan 
        { 
            get 
            { 
                return this._pan / 100; 
            } 
            set 
            {
                // Stored in DirectSound pan units, so a public 100 becomes 10000 and the getter
                // divides back.
                this._pan = value * 100;
                lock (bufferCountLock)
                {
                    if (this.curSecondary != null)
                        this.curSecondary.Pan = _pan;
                }
            }
        }
        int _pan;
        /// <summary>
        /// Volume saved by a mute and put back on unmute.
        /// </summary>
        int unMuteVolume;
        bool _Mute;
        public bool Mute 
        { 
            get 
            {
                return this._Mute; 
            } 
            set 
            {
                lock (bufferCountLock)
                {
                    if (this.curSecondary != null)
                    {
                        if (value)
                        {  // trying to mute it
                            // A buffer already at −10000 is left alone, so unMuteVolume is never
                            // overwritten with silence.
                            if ((curSecondary.Volume > -10000) && (!_Mute))
                            { // save the volume to restore it, then mute
                                unMuteVolume = curSecondary.Volume;
                                curSecondary.Volume = -10000;
                                this._volume = -10000;
                                _Mute = true;
                            }
                        }
                        else
                        {
                            if (_Mute)
                            { // restore the volume
                                this.curSecondary.Volume = unMuteVolume;
                                this._volume = unMuteVolume;
                            }
                            _Mute = false;
                        }
                    }
                    else if (value != _Mute)
                    {  // nothing playing: the volume is saved or restored for the next clip
                        if (value)
                            unMuteVolume = this._volume;
                        this._volume = value ? -10000 : unMuteVolume;
                        this._Mute = value;
                    }
                }
            } 
        }
        bool _playing;
        public bool Playing
        {
            get
            {
                return _playing;
            }
        }
        bool _paused;
        public bool Paused
        {
            get
            {
                return _paused;
            }
            set
            {
                // Set before the buffer stops and cleared after it plays again, so the waiting
                // thread holds the clip (not ends it) for as long as it is paused.
                if (value) _paused = true;
                // When nothing is playing, only the flag changes.
                if (_playing)
                {
                    if (value)
                    { // pausing it
                        curSecondary.Stop();
                        if (OnStopPlaying != null)
                            OnStopPlaying(); // notify the outside world
                    }
                    else
                    { // unpausing
                        // Stop leaves DirectSound's play cursor where it was, so Play resumes from
                        // the point where the pause began.
                        curSecondary.Play(0, PlayFlags.None);
                        if (OnStartPlaying != null)
                            OnStartPlaying(); // notify the outside world
                    }
                }
                _paused = value;
            }
        }
        public int QueueCount
        {
            get
            {
                int retVal;
                lock (SoundQueue)
                {
                    lock (bufferCountLock)
                    {
                        // Waiting clips plus loaded ones, including the one sounding. afterAdd
                        // therefore sees 1 for the first clip of an idle queue, and 2 when one
                        // clip plays and one more waits.
                        retVal = SoundQueue.Count + bufferCount;
                    }
                }
                return retVal;
            }
        }
        
        /// <summary>
        /// Milliseconds an end thread sleeps between one clip stopping and the next starting.
        /// </summary>
        public int _spacing = 200;
        public int Spacing
        {
            get { return this._spacing; }
            set { this._spacing = value; }
        }

        int _Handle;
        /// <summary>
        /// The handle last passed to Open.
        /// </summary>
        public int Handle { get { return this._Handle; } }

        public PlayQueue()
        {
            this.soundManager = new SoundManager();
            NotificationEventA = new AutoResetEvent(false);
            // NotificationPosition is a struct, so this assignment changes the array element
            // itself.
            NotificationPositionArrayA[0].Event = NotificationEventA;
            NotificationEventB = new AutoResetEvent(false);
            NotificationPositionArrayB[0].Event = NotificationEventB;
            LoadPlayDevices();
        }
        ~PlayQueue()
        {
            Dispose();
        }
        public bool Open(int Handle, string DeviceGUID)
        {
            // Stops playback and frees both buffers before the device behind them is replaced.
            this.Dump();
            if (this.soundManager != null)
                this.soundManager.Dispose();
            if (String.IsNullOrEmpty(DeviceGUID))
            {
                // The empty GUID is the one LoadPlayDevices labels as the default device.
                DeviceGUID = System.Guid.Empty.ToString();
            }
            _Handle = Handle;
            // The int handle is widened to an IntPtr for SoundManager.Open, whose result is
            // returned.
            return this.soundManager.Open((IntPtr)Handle, new System.Guid(DeviceGUID));
        }
        public void LoadPlayDevices()
        {
            this.soundManager.GetPlayDevices();
            // PlayDevices is rebuilt on every call, so entries from earlier calls are dropped.
            this.PlayDevices.Clear();
            if (this.soundManager.deviceCollection.Count <= 1)
            {
                // Placeholder entry whose DriverGUID stays null.
                PlayDeviceInfo NoSoundInfo = new PlayDeviceInfo();
                NoSoundInfo.Description = "(sound not availale)";
                PlayDevices.Add(NoSoundInfo);
            }
            else
            { 
                foreach (DeviceInformation info in this.soundManager.deviceCollection)
                {
                    PlayDeviceInfo ourInfo = new PlayDeviceInfo();
                    if (info.DriverGuid == System.Guid.Empty)
                    {
                        ourInfo.Description = "Windows Default Sound Device";
                    }
                    else
                    {
                        ourInfo.Description = info.Description;
                    }
                    ourInfo.DriverGUID = info.DriverGuid.ToString();
                    PlayDevices.Add(ourInfo);
                }
            }
        }

        #region private stuff
        /// <summary>
        /// The slot the next loadNext fills; it flips after every load. While one buffer plays it
        /// points to the other one, and when both are loaded loadNext refuses before it could
        /// overwrite the playing buffer.
        /// </summary>
        bool loadA = true;
        /// <summary>
        /// Returns true without loading when two buffers are already loaded, false when the queue
        /// is empty, and otherwise loads one clip and returns true. The slot's old buffer is
        /// disposed, and the whole clip is read into a new buffer sized to its data. The flags
        /// allow position notification, volume and pan control, and GlobalFocus keeps the clip
        /// audible when the window loses focus.
        /// </summary>
        bool loadNext()
        {
            if (bufferCount > 1)
                return true;

            lock (SoundQueue)
            {
                lock (bufferCountLock)
                {
                    if (SoundQueue.Count > 0)
                    {
                        SoundBufferDescription desc = new SoundBufferDescription();
                        desc.Flags = BufferFlags.ControlPositionNotify | BufferFlags.ControlVolume | BufferFlags.ControlPan |
                            BufferFlags.GlobalFocus;

                        if (loadA)
                        {
                            if (this.secondaryA != null)
                            {
                                secondaryA.Dispose();
                                secondaryA = null;
                            }

                            ToPlay toPlay = SoundQueue.Dequeue();
                            Stream s;
                            if (toPlay.FileName == null)
                                s = new MemoryStream(toPlay.WaveData);
                            else
                                s = new FileStream(toPlay.FileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                            WaveStream waveStream = new WaveStream(s);
                            try
                            {
                                desc.Format = waveStream.Format;
                                desc.SizeInBytes = (Int32)waveStream.Length;
                                byte[] waveData = new byte[desc.SizeInBytes];
                                waveStream.Read(waveData, 0, (Int32)waveStream.Length);
                                try
                                {
                                    secondaryA = new SecondarySoundBuffer(this.soundManager.Device, desc);
                                }
                                catch (DirectSoundException ex)
                                {
                                    // A lost buffer is rethrown as a plain Exception with a
                                    // readable message; other DirectSound errors propagate
                                    // unchanged to the adding caller or the end thread.
                                    if (ex.ResultCode.Name == "DSERR_BUFFERLOST")
                                        throw (new System.Exception("Buffer lost.  The sound device may have failed or been disconnected"));
                                    else
                                        throw (ex);
                                }
                                secondaryA.Write(waveData, 0, LockFlags.None);
                                byteLengthA = (Int32)waveStream.Length;
                                // Notification at the last byte: 1638 data bytes put it at offset
                                // 1637.
                                NotificationPositionArrayA[0].Offset = (Int32)waveStream.Length - 1;
                                secondaryA.SetNotificationPositions(NotificationPositionArrayA);
                            }
                            finally
                            {
                                if (waveStream != null)
                                    waveStream.Dispose();
                            }
                            s.Dispose();
                            // Set after creation so the new clip takes the current volume and pan,
                            // including −10000 while muted.
                            secondaryA.Volume = _volume;
                            secondaryA.Pan = _pan;
                        }
                        else
                        {
                            // Same steps as the A branch, for slot B.
                            if (this.secondaryB != null)
                            {
                                secondaryB.Dispose();
                                secondaryB = null;
                            }

                            ToPlay toPlay = SoundQueue.Dequeue();
                            Stream s;
                            if (toPlay.FileName == null)
                                s = new MemoryStream(toPlay.WaveData);
                            else
                                s = new FileStream(toPlay.FileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                            WaveStream waveStream = new WaveStream(s);
                            try
                            {
                                desc.Format = waveStream.Format;
                                desc.SizeInBytes = (Int32)waveStream.Length;
                                byte[] waveData = new byte[desc.SizeInBytes];
                                waveStream.Read(waveData, 0, (Int32)waveStream.Length);
                                try
                                {
                                    secondaryB = new SecondarySoundBuffer(this.soundManager.Device, desc);
                                }
                                catch (DirectSoundException ex)
                                {
                                    if (ex.ResultCode.Name == "DSERR_BUFFERLOST")
                                        throw (new System.Exception("Buffer lost.  The sound device may have failed or been disconnected"));
                                    else
                                        throw (ex);
                                }
                                secondaryB.Write(waveData, 0, LockFlags.None);
                                byteLengthB = (Int32)waveStream.Length;
                                NotificationPositionArrayB[0].Offset = (Int32)waveStream.Length - 1;
                                secondaryB.SetNotificationPositions(NotificationPositionArrayB);
                            }
                            finally
                            {
                                if (waveStream != null)
                                    waveStream.Dispose();
                            }
                            s.Dispose();
                            secondaryB.Volume = _volume;
                            secondaryB.Pan = _pan;
                        }
                        // The next load goes to the other slot, and this buffer counts as loaded.
                        loadA = !loadA;

                        bufferCount++;
                        return true;
                    }
                    else
                        return false;
                }
            }
        }
        /// <summary>
        /// Starts an idle queue, relying on loadNext filling A, since loadA is true at first and
        /// after every Dump. Returns false when there is no device or nothing to load.
        /// </summary>
        private bool Play()
        {
            if (this.soundManager.Device == null)
                return false;

            lock (bufferCountLock)
            {
                if (loadNext())
                {
                    curSecondary = secondaryA;
                    secondaryA.Play(0, PlayFlags.None);
                    if (OnFileStart != null) // notify the outside world
                        OnFileStart();
                    if (OnStartPlaying != null) // notify the outside world
                        OnStartPlaying();
                    _playing = true;
                    // A's watcher preloads the following clip and hands over to B once A stops.
                    CreateWaitForEndThreadA();
                    return (true);
                }
                else
                    return false;
            }
        }
        #endregion

        #region wave
        public bool AddFile(String Filename)
        {
            // A missing file is refused before anything is queued, and it raises no OnAdd.
            if (!File.Exists(Filename))
                return false;

            ToPlay toPlay = new ToPlay();
            toPlay.FileName = Filename;
            // afterAdd runs under the queue's lock, as in AddMemory: it takes the locks in the
            // order loadNext and the end threads do (SoundQueue, then bufferCountLock).
            lock (SoundQueue)
            {
                SoundQueue.Enqueue(toPlay);
                afterAdd();
            }
            return true;
        }
        public void AddMemory(byte[] wav)
        {
            ToPlay toPlay = new ToPlay();
            toPlay.WaveData = wav;
            lock (SoundQueue)
            {
                SoundQueue.Enqueue(toPlay);
                afterAdd();
            }
        }
        public void AddSilence(Int32 durationMS)
        {
            // Every clip is followed by a Spacing sleep, so the silence clip is shortened by one
            // gap. With 1000 ms and Spacing 200, the clip holds 800 ms of samples, which with the
            // 200 ms gap adds 1000 ms in all; a duration up to Spacing adds nothing.
            durationMS -= _spacing;
            if (durationMS <= 0)
                return;

            // The header plus zeroed 16-bit samples, which are silence: 1024 × 0.8 × 2 = 1638.4,
            // truncated to 1638 data bytes, making 1682 bytes in all.
            byte[] wav = new byte[Marshal.SizeOf(myWavHeader) + (Int32)(myWavHeader.SamplesPerSecond * (durationMS / 1000.0) * 2)];
            // Sets both lengths from the total before the header is serialized. myWavHeader is
            // shared, so each call overwrites the previous lengths.
            myWavHeader.FileLength = (uint)wav.Length;
            Buffer.BlockCopy(SerializeStructClass.SerializeStruct<wavHeader>(myWavHeader), 0, wav, 0, Marshal.SizeOf(myWavHeader));
            this.AddMemory(wav);
        }
        /// <summary>
        /// Runs after each enqueue. When one clip plays and the new clip is the only one waiting
        /// (QueueCount 2, one buffer loaded), it preloads that clip into the free buffer. When idle
        /// with exactly this one clip, it starts playback and raises OnQueueStart. In every other
        /// case the clip waits for an end thread's preload.
        /// </summary>
        private void afterAdd()
        {
            if (OnAdd != null)
                OnAdd();
            lock (bufferCountLock)
            {
                if ((_playing) && (this.QueueCount == 2) && (this.bufferCount == 1))
                    loadNext();
                else if (!_playing)
                {
                    if (this.QueueCount == 1)
                    {
                        this.Play();
                        if (OnQueueStart != null) // notify the outside world
                            OnQueueStart();
                    }
                }
            }
        }
        public void Dump()
        {
            int Count;
            lock (SoundQueue)
            {
                // The queue is emptied first, so Count holds only the loaded buffers and the
                // events fire only if something was loaded. When an end thread calls this at the
                // queue's end, the count is already 0 and that thread raises the events itself.
                this.SoundQueue.Clear();
                Count = this.QueueCount;
                // Detaches both watchers; each returns once it sees its field changed.
                EndWaitForEndThreadA();
                EndWaitForEndThreadB();
                // curSecondary is null when nothing was loaded, and the catch below swallows that
                // exception too.
                try
                {
                    curSecondary.Stop();
                }
                catch
                {
                    // in case the sound device was removed
                }
                bufferCount = 0;
                if (Count > 0)
                {
                    if (OnQueueDone != null)
                        OnQueueDone(); // notify the outside world
                    if (OnStopPlaying != null)
                        OnStopPlaying();
                }
                curSecondary = null;
                if (this.secondaryA != null)
                    this.secondaryA.Dispose();
                secondaryA = null;
                if (this.secondaryB != null)
                    this.secondaryB.Dispose();
                secondaryB = null;
                // Back to the idle state that Play expects, with the next load going to A.
                loadA = true;
                this._playing = false;
                this._paused = false;
            }
        }
        /// <summary>
        /// Ends the current clip early without touching the queue. The cursor is moved to the last
        /// byte and the buffer is played again, so it stops at once and its watcher makes the usual
        /// hand-over, Spacing pause included. Does nothing when no buffer is current.
        /// </summary>
        public void Skip()
        {
            lock (bufferCountLock)
            {
                if ((curSecondary == null) || (curSecondary.Format == null))
                    return;

                curSecondary.Stop();
                // For example, a 1638-byte clip in A restarts at byte 1637.
                curSecondary.CurrentPlayPosition = (curSecondary == secondaryA) ? byteLengthA - 1 : byteLengthB - 1;
                curSecondary.Play(0, PlayFlags.None);
            }
        }
        #endregion 

        #region Threads
        /// <summary>
        /// Replaces A's watcher: the old thread is only detached, not joined, and returns once its
        /// buffer stops and it finds the field changed. Background threads do not keep the process
        /// alive.
        /// </summary>
        private void CreateWaitForEndThreadA()
        {
            if (this.EndThreadA != null)
                EndWaitForEndThreadA();
            EndThreadA = new Thread(new ThreadStart(onCompletedA));
            EndThreadA.Name = "EndThreadA";
            EndThreadA.IsBackground = true;
            EndThreadA.Start();
        }
        private void EndWaitForEndThreadA()
        {
            if (EndThreadA == null)
                return;
            EndThreadA = null; // let it hang around and die naturally
        }
        private void onCompletedA()
        {
            // Preloads the next clip into B while A is still sounding; loadNext does nothing if B
            // is already loaded.
            lock (SoundQueue)
            {
                if (SoundQueue.Count > 0)
                    loadNext();
            }
            // Busy-waits until buffer A stops: it reached its end, Skip moved its cursor to the
            // last byte, or Dump stopped it; a pause holds it. The preload above runs first, so
            // the next clip is ready while A is still sounding. The status is read again after
            // the flag, as Paused sets the flag before it stops the buffer and clears it after
            // it plays the buffer again.
            // The buffer started with is held here, as Dump nulls the field on its own thread.
            SecondarySoundBuffer playing = secondaryA;
            if (playing == null)
                return; // Dump ran before this thread began: it already ended the queue
            while (playing.Status == BufferStatus.Playing || (_paused && EndThreadA == Thread.CurrentThread) || playing.Status == BufferStatus.Playing)
            { }
            if (EndThreadA != Thread.CurrentThread)
                return; // Dump let go of this thread: it already ended the queue
            bool more;
            lock (bufferCountLock)
            {
                // A has finished; any buffer still loaded is B, holding the next clip.
                bufferCount--;
                more = (bufferCount > 0);
            }
            if (more)
            {
                // Detaches B's previous watcher, which has already returned after its own clip.
                this.EndWaitForEndThreadB();
                // Held here, as Dump can dispose and null the field on its own thread.
                SecondarySoundBuffer next = this.secondaryB;
                if (next != null)
                {
                    lock (bufferCountLock)
                    {
                        // From here on, Volume, Pan, Mute and Skip act on B, even during the
                        // Spacing sleep.
                        curSecondary = next;
                    }
                    // B may have been loaded before Volume, Pan or Mute was set, so it takes them
                    // here.
                    next.Volume = _volume;
                    next.Pan = _pan;
                    if (_Mute)
                        next.Volume = -10000;
                    // The gap between clips; Dump may run during it.
                    Thread.Sleep(_spacing);
                    // Checked again because Dump can dispose and null the buffers during the
                    // sleep; under Dump's lock, so it can't run between the check and the hand-over.
                    lock (SoundQueue)
                    {
                        if (this.secondaryB == next)
                        {
                            next.Play(0, PlayFlags.None);
                            if (OnFileStart != null) // notify the outside world
                                OnFileStart();
                            CreateWaitForEndThreadB();
                            return;
                        }
                    }
                }
            }
            else
            {
                // No clip is left. OnStopPlaying comes first, then Dump, which raises nothing
                // because bufferCount is 0, then OnQueueDone.
                if (OnStopPlaying != null) // notify the outside world
                    OnStopPlaying();
                // Resets all state so the next add starts a fresh queue on buffer A; a clip added
                // from OnQueueDone starts it.
                Dump();
                if (OnQueueDone != null)
                    OnQueueDone();
            }
        }
        /// <summary>
        /// Same as CreateWaitForEndThreadA, for B. EndThreadB is reassigned in any case, which
        /// detaches any earlier B watcher.
        /// </summary>
        private void CreateWaitForEndThreadB()
        {
            if (this.EndThreadA != null)
                EndWaitForEndThreadB();
            EndThreadB = new Thread(new ThreadStart(onCompletedB));
            EndThreadB.Name = "EndThreadB";
            EndThreadB.IsBackground = true;
            EndThreadB.Start();
        }
        private void EndWaitForEndThreadB()
        {
            if (EndThreadB == null)
                return;
            EndThreadB = null; // let it hang around and die naturally
        }
        private void onCompletedB()
        {
            lock (SoundQueue)
            {
                if (SoundQueue.Count > 0)
                    loadNext();
            }
            // Same hand-over as onCompletedA, with the roles of A and B swapped.
            // The buffer started with is held here, as Dump nulls the field on its own thread.
            SecondarySoundBuffer playing = secondaryB;
            if (playing == null)
                return; // Dump ran before this thread began: it already ended the queue
            while (playing.Status == BufferStatus.Playing || (_paused && EndThreadB == Thread.CurrentThread) || playing.Status == BufferStatus.Playing)
            { }
            if (EndThreadB != Thread.CurrentThread)
                return; // Dump let go of this thread: it already ended the queue
            bool more;
            lock (bufferCountLock)
            {
                bufferCount--;
                more = (bufferCount > 0);
            }
            if (more)
            {
                // Detaches A's earlier watcher before A's next clip starts.
                this.EndWaitForEndThreadA();
                SecondarySoundBuffer next = this.secondaryA;
                if (next != null)
                {
                    lock (bufferCountLock)
                    {
                        curSecondary = next;
                    }
                    // Unlike onCompletedA, volume and pan are applied after the sleep, inside the
                    // lock, just before A starts.
                    Thread.Sleep(_spacing);
                    lock (SoundQueue)
                    {
                        if (this.secondaryA == next)
                        {
                            // A may have been loaded before Volume, Pan or Mute was set.
                            next.Volume = _volume;
                            next.Pan = _pan;
                            next.Play(0, PlayFlags.None);
                            if (_Mute)
                                next.Volume = -10000;
                            if (OnFileStart != null) // notify the outside world
                                OnFileStart();
                            // Starts A's watcher, so the hand-overs keep alternating A, B, A.
                            CreateWaitForEndThreadA();
                            return;
                        }
                    }
                }
            }
            else
            {
                if (OnStopPlaying != null) // notify the outside world
                    OnStopPlaying();
                // Same queue end as in onCompletedA.
                Dump();
                if (OnQueueDone != null)
                    OnQueueDone();
            }
        }
        #endregion

        #region cleanup
        /// <summary>
        /// Also called from the finalizer. Dump runs first, so the buffers are freed before the
        /// SoundManager whose device created them.
        /// </summary>
        public void Dispose()
        {
            this.Dump(); // this will stop the threads
            if (this.soundManager != null)
                this.soundManager.Dispose();
        }
        #endregion
    }
}
