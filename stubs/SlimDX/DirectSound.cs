// Stand-in for SlimDX (SlimDX.DirectSound), the members LANNONOR.Sound (032) calls. There is no
// sound device here: a buffer "plays" in real time (its status is Playing until the clip's length
// has passed; Stop, and the end, leave the cursor where playing stopped), and what it played, with its volume and pan applied, is mixed
// into one WAV file (44100 Hz, 16 bit, stereo unless a primary buffer set another format) on a
// timeline that starts at the first sound, so the gaps between clips are there too. The file is
// named by the DIRECTSOUND_WAV environment variable (read at each write: another name starts a new
// recording); unset, nothing is written.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Threading;
using SlimDX.Multimedia;

namespace SlimDX.DirectSound
{
    public enum CooperativeLevel { Normal = 1, Priority = 2 }

    [Flags]
    public enum BufferFlags
    {
        PrimaryBuffer = 0x1, GlobalFocus = 0x8000,
        ControlPan = 0x40, ControlVolume = 0x80, ControlPositionNotify = 0x100
    }

    [Flags]
    public enum BufferStatus { None = 0, Playing = 1 }

    public enum PlayFlags { None = 0 }

    public enum LockFlags { None = 0 }

    public class DirectSoundException : SlimDXException
    {
        public DirectSoundException(string name, string message) : base(new Result(name), message) { }

        internal static void Fail(string name, string message)
        {
            if (Configuration.ThrowOnError)
                throw new DirectSoundException(name, message);
        }
    }

    public class DeviceInformation
    {
        public string Description { get; internal set; }
        public Guid DriverGuid { get; internal set; }
    }

    public class DeviceCollection : ReadOnlyCollection<DeviceInformation>
    {
        internal DeviceCollection(IList<DeviceInformation> list) : base(list) { }
    }

    public class SoundBufferDescription
    {
        public BufferFlags Flags { get; set; }
        public int SizeInBytes { get; set; }
        public WaveFormat Format { get; set; }
    }

    public struct NotificationPosition
    {
        public int Offset { get; set; }
        public WaitHandle Event { get; set; }
    }

    public class DirectSound : IDisposable
    {
        // As DirectSound enumerates them: the default device (no GUID) first, then each device.
        internal static readonly Guid SpeakersGuid = new Guid("5a1e7d4e-0b7c-4c8e-9a43-3f5c0d2e8a11");

        public static DeviceCollection GetDevices()
        {
            return new DeviceCollection(new[]
            {
                new DeviceInformation { Description = "Primary Sound Driver", DriverGuid = Guid.Empty },
                new DeviceInformation { Description = "Speakers (WAV file stand-in)", DriverGuid = SpeakersGuid }
            });
        }

        public DirectSound() : this(Guid.Empty) { }

        public DirectSound(Guid device)
        {
            if (device != Guid.Empty && device != SpeakersGuid)
                throw new DirectSoundException("DSERR_NODRIVER", "no sound device " + device);
            OutputFormat = new WaveFormat { FormatTag = WaveFormatTag.Pcm, Channels = 2, SamplesPerSecond = 44100, BitsPerSample = 16, BlockAlignment = 4, AverageBytesPerSecond = 176400 };
        }

        internal WaveFormat OutputFormat;
        internal bool Disposed;

        public Result SetCooperativeLevel(IntPtr windowHandle, CooperativeLevel level)
        {
            return new Result("DS_OK");
        }

        public void Dispose()
        {
            Disposed = true;
        }
    }

    public abstract class SoundBuffer : IDisposable
    {
        protected readonly DirectSound device;
        protected readonly BufferFlags flags;

        protected SoundBuffer(DirectSound device, SoundBufferDescription description)
        {
            if (device == null || device.Disposed)
                throw new DirectSoundException("DSERR_UNINITIALIZED", "no open device");
            this.device = device;
            flags = description.Flags;
        }

        public virtual WaveFormat Format { get; set; }

        public virtual void Dispose() { }
    }

    public class PrimarySoundBuffer : SoundBuffer
    {
        public PrimarySoundBuffer(DirectSound device, SoundBufferDescription description) : base(device, description) { }

        /// <summary>The device's output format, that of the WAV file written.</summary>
        public override WaveFormat Format
        {
            get { return device.OutputFormat; }
            set
            {
                if (value.FormatTag != WaveFormatTag.Pcm || (value.BitsPerSample != 8 && value.BitsPerSample != 16) || value.Channels < 1 || value.Channels > 2)
                    DirectSoundException.Fail("DSERR_BADFORMAT", "unsupported primary format");
                else
                    device.OutputFormat = value;
            }
        }
    }

    public class SecondarySoundBuffer : SoundBuffer
    {
        private readonly byte[] data;
        private readonly WaveFormat format;
        private NotificationPosition[] notifications = new NotificationPosition[0];
        private int volume, pan;
        private int cursor;            // where the current segment began (the position, while stopped)
        private long segmentStart;     // Output clock ticks at which the cursor was (or will be) played
        private bool playing, disposed;
        private Timer endTimer;

        public SecondarySoundBuffer(DirectSound device, SoundBufferDescription description) : base(device, description)
        {
            WaveFormat f = description.Format;
            if (f == null || f.FormatTag != WaveFormatTag.Pcm || (f.BitsPerSample != 8 && f.BitsPerSample != 16) || f.Channels < 1 || f.Channels > 2
                || f.BlockAlignment != f.Channels * f.BitsPerSample / 8 || f.SamplesPerSecond < 100 || f.SamplesPerSecond > 200000)
                throw new DirectSoundException("DSERR_BADFORMAT", "unsupported wave format");
            if (description.SizeInBytes < 4 || description.SizeInBytes > 0x0FFFFFFF)
                throw new DirectSoundException("DSERR_INVALIDPARAM", "buffer size " + description.SizeInBytes);
            format = f;
            data = new byte[description.SizeInBytes];
        }

        public override WaveFormat Format { get { return format; } set { DirectSoundException.Fail("DSERR_INVALIDCALL", "a secondary buffer's format is fixed"); } }

        public void Write(byte[] source, int bufferOffset, LockFlags lockFlags)
        {
            Buffer.BlockCopy(source, 0, data, bufferOffset, Math.Min(source.Length, data.Length - bufferOffset));
        }

        public void SetNotificationPositions(NotificationPosition[] positions)
        {
            if ((flags & BufferFlags.ControlPositionNotify) == 0)
                DirectSoundException.Fail("DSERR_CONTROLUNAVAIL", "no ControlPositionNotify");
            else
                notifications = (NotificationPosition[])positions.Clone();
        }

        /// <summary>Hundredths of a decibel, -10000 (silent) to 0 (full).</summary>
        public int Volume
        {
            get { return volume; }
            set { SetControl(BufferFlags.ControlVolume, value, -10000, 0, ref volume); }
        }

        /// <summary>Hundredths of a decibel taken off the other side: -10000 (left only) to 10000 (right only).</summary>
        public int Pan
        {
            get { return pan; }
            set { SetControl(BufferFlags.ControlPan, value, -10000, 10000, ref pan); }
        }

        private void SetControl(BufferFlags control, int value, int min, int max, ref int field)
        {
            if ((flags & control) == 0 || value < min || value > max)
            {
                DirectSoundException.Fail((flags & control) == 0 ? "DSERR_CONTROLUNAVAIL" : "DSERR_INVALIDPARAM", control + " " + value);
                return;
            }
            lock (this)
            {
                // What played so far keeps the old setting; the rest of the clip takes the new one.
                if (Settle())
                    MoveTo(Reached());
                field = value;
            }
        }

        public BufferStatus Status
        {
            get { lock (this) return Settle() ? BufferStatus.Playing : BufferStatus.None; }
        }

        public int CurrentPlayPosition
        {
            get { lock (this) return Settle() ? Reached() : cursor; }
            set
            {
                lock (this)
                {
                    if (Settle())
                        MoveTo(Reached());
                    cursor = Math.Max(0, Math.Min(value, data.Length));
                    if (playing)
                        Arm();
                }
            }
        }

        public void Play(int priority, PlayFlags playFlags)
        {
            lock (this)
            {
                if (disposed || playing)
                    return;
                playing = true;
                segmentStart = Output.Now;
                Arm();
            }
        }

        public void Stop()
        {
            lock (this)
            {
                if (Settle())
                    MoveTo(Reached());
                playing = false;
                StopTimer();
            }
        }

        public override void Dispose()
        {
            Stop();
            disposed = true;
        }

        /// <summary>The byte position reached now by the segment playing since segmentStart.</summary>
        private int Reached()
        {
            long bytes = (long)((double)(Output.Now - segmentStart) / Stopwatch.Frequency * format.AverageBytesPerSecond);
            return (int)Math.Min(cursor + bytes - bytes % format.BlockAlignment, data.Length);
        }

        /// <summary>Writes out what played from the cursor to position and starts a new segment there.</summary>
        private void MoveTo(int position)
        {
            Output.Mix(device.OutputFormat, segmentStart, data, cursor, position, format, Gain(volume, Math.Min(0, -pan)), Gain(volume, Math.Min(0, pan)));
            foreach (NotificationPosition n in notifications)
                if (n.Offset >= cursor && n.Offset < position && n.Event is EventWaitHandle)
                    ((EventWaitHandle)n.Event).Set();
            segmentStart += (long)((double)(position - cursor) / format.AverageBytesPerSecond * Stopwatch.Frequency);
            cursor = position;
        }

        /// <summary>Whether it is still playing; at the clip's end it writes the rest out and stops
        /// there.</summary>
        private bool Settle()
        {
            if (playing && Reached() >= data.Length)
            {
                MoveTo(data.Length);
                playing = false;
                StopTimer();
            }
            return playing;
        }

        /// <summary>A timer for the clip's end, so it ends and is written even when nobody asks.</summary>
        private void Arm()
        {
            StopTimer();
            double seconds = (double)(data.Length - cursor) / format.AverageBytesPerSecond - (double)(Output.Now - segmentStart) / Stopwatch.Frequency;
            endTimer = new Timer(_ => { lock (this) if (Settle()) Arm(); }, null, Math.Max(0, (long)Math.Ceiling(seconds * 1000)), Timeout.Infinite);
        }

        private void StopTimer()
        {
            if (endTimer != null)
                endTimer.Dispose();
            endTimer = null;
        }

        private static double Gain(int volume, int panAttenuation)
        {
            int db100 = volume + panAttenuation;
            return volume <= -10000 || db100 <= -10000 ? 0 : Math.Pow(10, db100 / 2000.0);
        }
    }

    /// <summary>The WAV file that stands in for the speakers: one timeline for the process.</summary>
    internal static class Output
    {
        private static readonly Stopwatch clock = Stopwatch.StartNew();
        private static long origin = -1;
        private static WaveFormat outFormat;
        private static string outFile;
        private static short[] samples = new short[0];
        private static int frames;

        public static long Now { get { return clock.ElapsedTicks; } }

        /// <summary>Mixes bytes [from, to) of a clip, started at clock time 'at', into the file.</summary>
        public static void Mix(WaveFormat deviceFormat, long at, byte[] data, int from, int to, WaveFormat f, double gainL, double gainR)
        {
            string file = Environment.GetEnvironmentVariable("DIRECTSOUND_WAV");
            if (string.IsNullOrEmpty(file) || to <= from)
                return;
            lock (clock)
            {
                if (origin < 0 || file != outFile)
                {   // the first sound, or the setting names another file: a new recording
                    origin = at;
                    outFormat = deviceFormat;
                    outFile = file;
                    frames = 0;
                    samples = new short[0];
                }
                int rate = outFormat.SamplesPerSecond, ch = outFormat.Channels;
                long first = (long)Math.Round((double)(at - origin) / Stopwatch.Frequency * rate);
                int srcFrames = (to - from) / f.BlockAlignment;
                int n = (int)((long)srcFrames * rate / f.SamplesPerSecond);
                if (first + n > frames)
                {
                    frames = (int)(first + n);
                    if (frames * ch > samples.Length)
                        Array.Resize(ref samples, Math.Max(frames * ch, samples.Length * 2));
                }
                for (int j = 0; j < n; j++)
                {
                    double pos = (double)j * f.SamplesPerSecond / rate;
                    int i = (int)pos;
                    double frac = pos - i, l = Sample(data, from, f, i, 0, frac, srcFrames), r = Sample(data, from, f, i, f.Channels - 1, frac, srcFrames);
                    l *= gainL;
                    r *= gainR;
                    long o = (first + j) * ch;
                    if (ch == 1)
                        Add(o, (l + r) / 2);
                    else
                    {
                        Add(o, l);
                        Add(o + 1, r);
                    }
                }
                Write(file);
            }
        }

        /// <summary>One channel's sample (-32768..32767) at frame i + frac, linearly interpolated.</summary>
        private static double Sample(byte[] data, int from, WaveFormat f, int i, int channel, double frac, int count)
        {
            double a = Raw(data, from, f, i, channel);
            return i + 1 < count ? a + (Raw(data, from, f, i + 1, channel) - a) * frac : a;
        }

        private static double Raw(byte[] data, int from, WaveFormat f, int i, int channel)
        {
            int at = from + i * f.BlockAlignment + channel * f.BitsPerSample / 8;
            return f.BitsPerSample == 8 ? (data[at] - 128) * 256 : (short)(data[at] | data[at + 1] << 8);
        }

        private static void Add(long o, double v)
        {
            samples[o] = (short)Math.Max(short.MinValue, Math.Min(short.MaxValue, Math.Round(samples[o] + v)));
        }

        private static void Write(string file)
        {
            int ch = outFormat.Channels, bytesPer = outFormat.BitsPerSample / 8, dataBytes = frames * ch * bytesPer;
            using (var w = new BinaryWriter(File.Create(file)))
            {
                w.Write("RIFF".ToCharArray());
                w.Write(36 + dataBytes);
                w.Write("WAVEfmt ".ToCharArray());
                w.Write(16);
                w.Write((short)1);
                w.Write((short)ch);
                w.Write(outFormat.SamplesPerSecond);
                w.Write(outFormat.SamplesPerSecond * ch * bytesPer);
                w.Write((short)(ch * bytesPer));
                w.Write((short)(bytesPer * 8));
                w.Write("data".ToCharArray());
                w.Write(dataBytes);
                for (int k = 0; k < frames * ch; k++)
                    if (bytesPer == 1)
                        w.Write((byte)((samples[k] >> 8) + 128));
                    else
                        w.Write(samples[k]);
            }
        }
    }
}
