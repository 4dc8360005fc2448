// Stand-in for the vendor serial library WSC32 (wsc.h, class wwsc_h: the Sio functions the
// callers use). Port index n is the device that wsc.Settings maps to COM<n+1> (a pty made by socat
// serves), opened raw through libc's termios; a reader thread fills the receive queue. DTR/RTS
// changes are set on the device where it has modem lines and written with a time stamp to
// Settings.TraceFile. SioKeyCode refuses every key code: the vendor's key can't be had.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace wsc.h
{
    public static unsafe class wwsc_h
    {
        public const int IE_BADID = -1;
        public const int IE_OPEN = -2;
        public const int IE_NOPEN = -3;
        public const int IE_BAUDRATE = -12;
        public const int WSC_RANGE = -101;
        public const int WSC_WIN32ERR = -103;
        public const int WSC_TIMEOUT = -107;
        public const int WSC_KEYCODE = -108;

        public const int WSC_NoParity = 0;
        public const int WSC_OneStopBit = 0;
        public const int WSC_One5StopBits = 1;
        public const int WSC_TwoStopBits = 2;
        public const int WSC_WordLength8 = 3;

        class Port
        {
            public int Fd;
            public string Name;
            public byte[] Termios = new byte[64];
            public List<byte> Rx = new List<byte>();
            public int Lines;
            public volatile bool Closing;
            public Thread Reader;
        }

        static readonly Dictionary<int, Port> ports = new Dictionary<int, Port>();
        static readonly object traceLock = new object();
        static string lastSystemError = "";

        public static int SioKeyCode(int KeyCode)
        {
            return WSC_KEYCODE;
        }

        public static int SioReset(int Port, int RxQueSize, int TxQueSize)
        {
            if (Port < 0) return IE_BADID;
            lock (ports)
            {
                if (ports.ContainsKey(Port)) return IE_OPEN;
                string path = wsc.Settings.DevicePath(Port + 1);
                if (string.IsNullOrEmpty(path)) return IE_BADID;
                int fd = open(path, O_RDWR | O_NOCTTY | O_NONBLOCK);
                if (fd < 0) return SystemError(path);
                Port p = new Port { Fd = fd, Name = "COM" + (Port + 1) };
                fcntl(fd, F_SETFL, 0);
                if (tcgetattr(fd, p.Termios) < 0)
                {
                    int err = SystemError(path);
                    close(fd);
                    return err;
                }
                cfmakeraw(p.Termios);
                SetCflag(p, CLOCAL | CREAD, 0);
                tcsetattr(fd, TCSANOW, p.Termios);
                tcflush(fd, TCIOFLUSH);
                p.Reader = new Thread(ReadLoop) { IsBackground = true, Name = "wsc " + p.Name };
                p.Reader.Start(p);
                ports.Add(Port, p);
                return 0;
            }
        }

        public static int SioDone(int Port)
        {
            Port p;
            lock (ports)
            {
                if (!ports.TryGetValue(Port, out p)) return IE_NOPEN;
                ports.Remove(Port);
            }
            p.Closing = true;
            lock (p) Monitor.PulseAll(p);
            p.Reader.Join();
            close(p.Fd);
            return 0;
        }

        public static int SioBaud(int Port, int Baud)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            uint speed;
            if (!Speeds.TryGetValue(Baud, out speed)) return IE_BAUDRATE;
            lock (p)
            {
                cfsetspeed(p.Termios, speed);
                return tcsetattr(p.Fd, TCSANOW, p.Termios) < 0 ? SystemError(p.Name) : 0;
            }
        }

        public static int SioParms(int Port, int Parity, int StopBits, int DataBits)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            if (Parity != WSC_NoParity || DataBits != WSC_WordLength8 || StopBits < 0 || StopBits > 2) return WSC_RANGE;
            lock (p)
            {
                // 1.5 stop bits exist only with 5 data bits; termios has one or two.
                SetCflag(p, StopBits == WSC_OneStopBit ? 0 : CSTOPB, CSTOPB);
                return tcsetattr(p.Fd, TCSANOW, p.Termios) < 0 ? SystemError(p.Name) : 0;
            }
        }

        /// <summary>Cmd 'S' sets the line, 'C' clears it, 'R' returns it (1 or 0).</summary>
        public static int SioDTR(int Port, char Cmd)
        {
            return Line(Port, Cmd, TIOCM_DTR, "DTR");
        }

        public static int SioRTS(int Port, char Cmd)
        {
            return Line(Port, Cmd, TIOCM_RTS, "RTS");
        }

        /// <summary>
        /// Waits until Count bytes are queued; returns the number queued, or WSC_TIMEOUT after
        /// Timeout ms (negative: no limit).
        /// </summary>
        public static int SioRxWait(int Port, int Count, int Timeout)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            int end = Environment.TickCount + Timeout;
            lock (p)
            {
                while (p.Rx.Count < Count)
                {
                    if (p.Closing) return IE_NOPEN;
                    int left = Timeout < 0 ? System.Threading.Timeout.Infinite : end - Environment.TickCount;
                    if (Timeout >= 0 && left <= 0) return WSC_TIMEOUT;
                    Monitor.Wait(p, left);
                }
                return p.Rx.Count;
            }
        }

        public static int SioRxQue(int Port)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            lock (p) return p.Rx.Count;
        }

        /// <summary>Takes up to Size queued bytes without waiting; returns how many.</summary>
        public static int SioGets(int Port, byte* Buffer, int Size)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            lock (p) return Take(p, Buffer, Math.Min(Size, p.Rx.Count));
        }

        /// <summary>
        /// Waits up to Timeout ms until Char is queued (or Size bytes are), then takes the bytes up
        /// to and including it. Returns 0 on a timeout, leaving the queue as it is.
        /// </summary>
        public static int SioGetsC(int Port, byte* Buffer, int Size, int Timeout, int Char)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            int end = Environment.TickCount + Timeout;
            lock (p)
            {
                while (true)
                {
                    int at = p.Rx.IndexOf((byte)Char);
                    if (at >= 0 && at < Size) return Take(p, Buffer, at + 1);
                    if (p.Rx.Count >= Size) return Take(p, Buffer, Size);
                    if (p.Closing) return IE_NOPEN;
                    int left = Timeout < 0 ? System.Threading.Timeout.Infinite : end - Environment.TickCount;
                    if (Timeout >= 0 && left <= 0) return 0;
                    Monitor.Wait(p, left);
                }
            }
        }

        public static int SioRxClear(int Port)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            lock (p)
            {
                tcflush(p.Fd, TCIFLUSH);
                p.Rx.Clear();
            }
            return 0;
        }

        public static int SioTxClear(int Port)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            tcflush(p.Fd, TCOFLUSH);
            return 0;
        }

        /// <summary>Writes Size bytes; returns the number written.</summary>
        public static int SioPuts(int Port, byte* Buffer, int Size)
        {
            Port p = Get(Port);
            if (p == null) return IE_NOPEN;
            int done = 0;
            while (done < Size)
            {
                long n = (long)write(p.Fd, Buffer + done, (IntPtr)(Size - done));
                if (n < 0) return SystemError(p.Name);
                done += (int)n;
            }
            return done;
        }

        public static int SioPutc(int Port, byte Ch)
        {
            return SioPuts(Port, &Ch, 1);
        }

        public static string ErrorText(int Code)
        {
            switch (Code)
            {
                case IE_BADID: return "No such port: no device is set for it (WSC_COM<n>)";
                case IE_OPEN: return "Port is already open";
                case IE_NOPEN: return "Port is not open";
                case IE_BAUDRATE: return "Unsupported baud rate";
                case WSC_RANGE: return "Parameter out of range";
                case WSC_WIN32ERR: return "System error: " + lastSystemError;
                case WSC_TIMEOUT: return "Timed out";
                case WSC_KEYCODE: return "Key code not accepted";
                default: return "Error " + Code;
            }
        }

        static Port Get(int port)
        {
            Port p;
            lock (ports) return ports.TryGetValue(port, out p) ? p : null;
        }

        static int Take(Port p, byte* buffer, int n)
        {
            for (int i = 0; i < n; i++) buffer[i] = p.Rx[i];
            p.Rx.RemoveRange(0, n);
            return n;
        }

        static int Line(int port, char cmd, int bit, string name)
        {
            Port p = Get(port);
            if (p == null) return IE_NOPEN;
            lock (p)
            {
                if (cmd == 'R') return (p.Lines & bit) != 0 ? 1 : 0;
                if (cmd != 'S' && cmd != 'C') return WSC_RANGE;
                DateTime at = DateTime.Now;
                p.Lines = cmd == 'S' ? p.Lines | bit : p.Lines & ~bit;
                // A pty has no modem lines, so this fails there and the trace is what remains.
                ioctl(p.Fd, (UIntPtr)(cmd == 'S' ? TIOCMBIS : TIOCMBIC), ref bit);
                string file = wsc.Settings.TraceFile;
                if (!string.IsNullOrEmpty(file))
                    lock (traceLock)
                        File.AppendAllText(file, string.Format("{0:yyyy-MM-dd HH:mm:ss.ffffff} {1} {2} {3}\n", at, p.Name, name, cmd == 'S' ? 1 : 0));
                return 0;
            }
        }

        static void ReadLoop(object o)
        {
            Port p = (Port)o;
            byte[] buf = new byte[4096];
            pollfd pfd = new pollfd { fd = p.Fd, events = POLLIN };
            while (!p.Closing)
            {
                pfd.revents = 0;
                if (poll(ref pfd, 1, 50) <= 0) continue;
                long n = -1;
                if ((pfd.revents & POLLIN) != 0)
                    fixed (byte* b = buf) n = (long)read(p.Fd, b, (IntPtr)buf.Length);
                if (n <= 0)
                {
                    Thread.Sleep(50);   // the other end is gone (POLLHUP) or nothing came
                    continue;
                }
                lock (p)
                {
                    for (int i = 0; i < n; i++) p.Rx.Add(buf[i]);
                    Monitor.PulseAll(p);
                }
            }
        }

        static int SystemError(string what)
        {
            int errno = Marshal.GetLastWin32Error();
            lastSystemError = what + ": " + Marshal.PtrToStringAnsi(strerror(errno));
            return WSC_WIN32ERR;
        }

        static void SetCflag(Port p, uint set, uint clear)
        {
            uint cflag = BitConverter.ToUInt32(p.Termios, 8);
            cflag = (cflag & ~clear) | set;
            Array.Copy(BitConverter.GetBytes(cflag), 0, p.Termios, 8, 4);
        }

        static readonly Dictionary<int, uint> Speeds = new Dictionary<int, uint>
        {
            { 300, 7 }, { 600, 8 }, { 1200, 9 }, { 1800, 10 }, { 2400, 11 }, { 4800, 12 }, { 9600, 13 },
            { 19200, 14 }, { 38400, 15 }, { 57600, 0x1001 }, { 115200, 0x1002 }, { 230400, 0x1003 },
        };

        // Linux values
        const int O_RDWR = 2, O_NOCTTY = 0x100, O_NONBLOCK = 0x800, F_SETFL = 4;
        const int TCSANOW = 0, TCIFLUSH = 0, TCOFLUSH = 1, TCIOFLUSH = 2;
        const uint CSTOPB = 0x40, CREAD = 0x80, CLOCAL = 0x800;
        const int TIOCMBIS = 0x5416, TIOCMBIC = 0x5417, TIOCM_DTR = 2, TIOCM_RTS = 4;
        const short POLLIN = 1;

        [StructLayout(LayoutKind.Sequential)]
        struct pollfd { public int fd; public short events; public short revents; }

        [DllImport("libc", SetLastError = true)] static extern int open(string path, int flags);
        [DllImport("libc")] static extern int close(int fd);
        [DllImport("libc", SetLastError = true)] static extern IntPtr read(int fd, byte* buf, IntPtr count);
        [DllImport("libc", SetLastError = true)] static extern IntPtr write(int fd, byte* buf, IntPtr count);
        [DllImport("libc")] static extern int poll(ref pollfd fds, uint nfds, int timeout);
        [DllImport("libc")] static extern int fcntl(int fd, int cmd, int arg);
        [DllImport("libc")] static extern int ioctl(int fd, UIntPtr request, ref int arg);
        [DllImport("libc", SetLastError = true)] static extern int tcgetattr(int fd, byte[] termios);
        [DllImport("libc", SetLastError = true)] static extern int tcsetattr(int fd, int when, byte[] termios);
        [DllImport("libc")] static extern void cfmakeraw(byte[] termios);
        [DllImport("libc")] static extern int cfsetspeed(byte[] termios, uint speed);
        [DllImport("libc")] static extern int tcflush(int fd, int queue);
        [DllImport("libc")] static extern IntPtr strerror(int errnum);
    }
}
