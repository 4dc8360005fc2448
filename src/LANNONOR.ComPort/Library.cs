/*
 * Wraps a serial port for text and binary I/O and, while RThreshold is above zero, raises
 * DataReceived or DataReceivedBinary as data arrives. The port's encoding is code page 28591
 * (ISO-8859-1), so each byte maps to the char of the same value and the text and byte paths see
 * the same data. Read calls clear TimedOut and set it when the port's read throws
 * TimeoutException, returning whatever arrived before that. Event handlers split incoming data on
 * the configured terminator, keep the unfinished tail in dataReceivedBuffer or oMemoryStream, and
 * hand each complete packet to subscribers on a new thread.
 */
using System.Runtime.InteropServices;
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Diagnostics;
using System.Threading;
using LANNONOR.ComPort;

namespace LANNONOR.ComPort
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComSourceInterfaces(typeof(IwwCOMEvents))]
    [Guid("990F741A-9F9E-465C-A64E-C135FD89B809")]
    public class Library : ILibrary
    {
        public delegate void delDataReceived(string Data);
        public delegate void delDataReceivedBinary(byte[] data);

        public event delDataReceived DataReceived;
        public event delDataReceivedBinary DataReceivedBinary;

        public bool TimedOut { get { return _TimedOut; } }

        private bool _TimedOut;

        public int InfiniteTimeout = -1;

        public int RThreshold
        {
            get { return _rThreshold; }
            // Every assignment clears TimedOut and discards unread input, even when the value does
            // not change.
            set
            {
                _TimedOut = false;

                // Flush the buffer
                _port.DotNetSerialPort.DiscardInBuffer();

                // Zero or less detaches both handlers. Removing a delegate that is not attached
                // does nothing, and a new delegate for the same method and target equals the
                // attached one, so these lines work whichever mode was active.
                if (value <= 0)
                {
                    _port.DotNetSerialPort.DataReceived -= new System.IO.Ports.SerialDataReceivedEventHandler(this.port_DataReceived);
                    _port.DotNetSerialPort.DataReceived -= new System.IO.Ports.SerialDataReceivedEventHandler(this.port_DataReceivedBinary);
                    value = 0;   // Do not accept negative thresholds
                    rThresholdInterruptSet = false;
                }
                else if (value > 0)
                {
                    // Set new threshold and assign event handler
                    _port.DotNetSerialPort.ReceivedBytesThreshold = value;
                    // This flag stops a second subscription when only the threshold changes, e.g.
                    // going from 1 to 8 keeps the one handler already attached and changes only
                    // ReceivedBytesThreshold.
                    if (!rThresholdInterruptSet)
                    {
                        // The handler is chosen from the binary flag at attach time, which is why
                        // DataReceivedEventBinary detaches and reattaches to make a mode change
                        // take effect.
                        if (_dataReceivedEventBinary)
                        {
                            _port.DotNetSerialPort.DataReceived += new System.IO.Ports.SerialDataReceivedEventHandler(this.port_DataReceivedBinary);
                        }
                        else
                        {
                            _port.DotNetSerialPort.DataReceived += new System.IO.Ports.SerialDataReceivedEventHandler(this.port_DataReceived);
                        }
                        rThresholdInterruptSet = true;
                    }
                }
                _rThreshold = value;
            }
        }
        /// <summary>
        /// True while one of the two port handlers is subscribed; reset whenever the handlers are
        /// detached.
        /// </summary>
        private bool rThresholdInterruptSet;
        private int _rThreshold;

        /// <summary>
        /// Writes nothing unless Log is true; each setting goes out through its own LogComment
        /// call.
        /// </summary>
        public void LogParameters()
        {
            // The port parameters should now be written into the .wwl file
            if (Log)
            {
                LogComment("Port:      " + _port.PortName);
                LogComment("Baud:      " + _port.BaudRate.ToString());
                LogComment("Stop Bits: " + _port.StopBits.ToString());
                LogComment("DTR:       " + _port.DtrEnable.ToString());
                LogComment("RTS:       " + _port.RtsEnable.ToString());
            }
        }

        /// <summary>
        /// When null or empty, text events carry whatever ReadExisting returns, with no packet
        /// framing.
        /// </summary>
        private string _dataReceivedEventPacketTerminator;
        public string DataReceivedEventPacketTerminator { get { return _dataReceivedEventPacketTerminator; } set { _dataReceivedEventPacketTerminator = value; } }
        /// <summary>
        /// Zero turns binary framing off, so a zero byte cannot serve as the terminator.
        /// </summary>
        private byte _dataReceivedEventBinaryPacketTerminator;
        public byte DataReceivedEventBinaryPacketTerminator { get { return _dataReceivedEventBinaryPacketTerminator; } set { _dataReceivedEventBinaryPacketTerminator = value; } }

        /// <summary>
        /// Holds received text after the last terminator until the rest of the packet arrives. It
        /// starts null, which string concatenation treats as empty.
        /// </summary>
        private string dataReceivedBuffer;

        /// <summary>
        /// Read by RThreshold when it attaches a handler. Changing the mode while RThreshold is
        /// zero leaves events off, and any change discards unread input because the property
        /// reassigns RThreshold.
        /// </summary>
        private bool _dataReceivedEventBinary;
        /// <summary>
        /// Setting RThreshold to 0 and back detaches the old handler and attaches the one of the
        /// new mode.
        /// </summary>
        public bool DataReceivedEventBinary { get { return _dataReceivedEventBinary; } set { _dataReceivedEventBinary = value; int r = RThreshold; RThreshold = 0; RThreshold = r; } }

        private IO_SerialPort _port;
        public IPort Port { get { return _port; } }

        public bool Log { get; set; }
        public PortStatus PortStatus { get; }
        public bool ShowAsciiOfBinaryInLog { get; set; }

        public Library()
        {
            _port = new IO_SerialPort();
            _port.DotNetSerialPort.Encoding = Encoding.GetEncoding(28591);
        }

        /// <summary>
        /// The finalizer passes disposing = false, so it leaves the managed port, which may already
        /// be finalized, alone.
        /// </summary>
        ~Library()
        {
            // Dispose() does not suppress finalization, so this still runs later but does no work
            // once disposedValue is true.
            Dispose(false);
        }

        /// <summary>
        /// Returns a 256-char string whose char at index n has code n, from U+0000 to U+00FF. Under
        /// this port's encoding, passing it to Write sends the bytes 0 to 255 in order.
        /// </summary>
        public string returnall()
        {
            string aString = "";

            for (int n = 0; n < 256; n++)
            {
                aString += ((char)n).ToString();
            }

            return aString;
        }

        /// <summary>
        /// Makes a single port read and copies out only what it returned, so with 4 of 10 bytes
        /// ready it returns a 4-byte array. A timeout returns an empty array with TimedOut set.
        /// </summary>
        public byte[] ReadBinary(int cnt)
        {
            byte[] result = new byte[cnt];
            _TimedOut = false;
            int bytesRead = 0;
            try
            {
                bytesRead = _port.DotNetSerialPort.Read(result, 0, cnt);
            }

            catch (TimeoutException ex)
            {
                _TimedOut = true;
            }

            byte[] newresult = new byte[bytesRead];

            Array.Copy(result, newresult, bytesRead);

            return newresult;
        }

        /// <summary>
        /// Carries the unfinished binary packet between port_DataReceivedBinary calls. It is
        /// emptied after each terminator and disposed in Dispose.
        /// </summary>
        System.IO.MemoryStream oMemoryStream = new System.IO.MemoryStream();

        /// <summary>
        /// Uses the same single-read pattern as ReadBinary, but for chars. The result is cut to the
        /// count actually read, and a timeout yields an empty string.
        /// </summary>
        public string Read(int cnt)
        {
            char[] result = new char[cnt];
            _TimedOut = false;
            int bytesRead = 0;

            try
            {
                bytesRead = _port.DotNetSerialPort.Read(result, 0, cnt);
            }

            catch (TimeoutException ex)
            {
                _TimedOut = true;
            }

            return new string(result).Substring(0, bytesRead);
        }

        public void Write(string s)
        {
            _port.DotNetSerialPort.Write(s);
        }

        public void WriteByte(byte aChar)
        {
            byte[] char_data = { aChar };
            _port.DotNetSerialPort.Write(char_data, 0, 1);
        }
        /// <summary>
        /// b must not be null; the whole array is sent.
        /// </summary>
        public void WriteBinary(byte[] b)
        {
            _port.DotNetSerialPort.Write(b, 0, b.Length);
        }

        /// <summary>
        /// Unlike Read, this keeps reading one byte at a time until cnt bytes arrive or a read
        /// times out. Bytes are cast straight to char, so 0x41 becomes 'A' and 0xE9 becomes U+00E9.
        /// On timeout the bytes already read are returned with TimedOut set.
        /// </summary>
        public string ReadWait(int cnt)
        {
            char[] outString = new char[cnt];

            _TimedOut = false;
            int n = 0;
            while (n < cnt)
            {
                try
                {
                    outString[n] = (char)_port.DotNetSerialPort.ReadByte();
                    n++;
                }
                catch (TimeoutException ex)
                {
                    _TimedOut = true;
                    break;
                }
            }

            // Reached when nothing arrived before the first timeout, or when cnt was zero.
            if (n == 0)
            {
                return "";
            }

            return new string(outString).Substring(0, n);
        }

        /// <summary>
        /// Byte version of ReadWait: it collects up to cnt bytes, stops at the first timeout and
        /// trims the array to the count read, e.g. 3 of 5 bytes before a timeout gives a 3-byte
        /// array.
        /// </summary>
        public byte[] ReadWaitBinary(int cnt)
        {
            byte[] outString = new byte[cnt];

            _TimedOut = false;
            int n = 0;
            while (n < cnt)
            {
                try
                {
                    outString[n] = (byte)_port.DotNetSerialPort.ReadByte();
                    n++;
                }
                catch (TimeoutException ex)
                {
                    _TimedOut = true;
                    break;
                }
            }

            byte[] newoutStr = new byte[n];
            Array.Copy(outString, newoutStr, n);

            return newoutStr;
        }

        /// <summary>
        /// A timeout returns "" with TimedOut set. Any other exception also returns "", but with
        /// TimedOut left false.
        /// </summary>
        public string ReadTo(string To)
        {
            _TimedOut = false;

            try
            {
                return _port.DotNetSerialPort.ReadTo(To);
            }
            catch (TimeoutException tex)
            {
                _TimedOut = true;
                return "";
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Reads byte by byte until To arrives and returns the bytes before it, leaving out the
        /// terminator; with To 0x0D, input 31 32 0D returns {0x31, 0x32}. A timeout returns the
        /// bytes gathered so far with TimedOut set, and other exceptions propagate.
        /// </summary>
        public byte[] ReadToBinary(byte To)
        {
            byte thisByte = 0;

            _TimedOut = false;

            // This local stream shadows the field of the same name, so a packet built here never
            // mixes with the event handler's partial packet.
            System.IO.MemoryStream oMemoryStream = new System.IO.MemoryStream();
            try
            {
                while (true)
                {

                    thisByte = (byte)_port.DotNetSerialPort.ReadByte();
                    if (thisByte == To)
                    {
                        byte[] results = new byte[oMemoryStream.Length];
                        oMemoryStream.Position = 0;
                        oMemoryStream.Read(results, 0, results.Length);

                        oMemoryStream.Dispose();
                        return results;
                    }
                    else
                    {
                        oMemoryStream.WriteByte(thisByte);
                    }
                }
            }
            catch (TimeoutException tex)
            {
                _TimedOut = true;
                byte[] results = new byte[oMemoryStream.Length];
                oMemoryStream.Position = 0;
                oMemoryStream.Read(results, 0, results.Length);

                oMemoryStream.Dispose();
                return results;
            }
        }

        public void DiscardInbuffer()
        {
            _port.DotNetSerialPort.DiscardInBuffer();
        }

        public void DiscardOutBuffer()
        {
            _port.DotNetSerialPort.DiscardOutBuffer();
        }

        /// <summary>
        /// Runs on a separate thread for each packet, so subscribers are called off the port's
        /// event thread and two packets may be handled concurrently or out of order.
        /// </summary>
        private void SendInterruptData(object messageObj)
        {
            DataReceived?.Invoke((string)messageObj);
        }

        private void port_DataReceived(object sender, System.IO.Ports.SerialDataReceivedEventArgs e)
        {
            // Does nothing while events are off or nobody subscribes; in that case the data stays
            // unread in the port's input buffer.
            if (_rThreshold > 0 && DataReceived != null)
            {
                // Without a terminator, each event forwards everything ReadExisting returns as one
                // chunk, however the arrival happens to be split.
                if (string.IsNullOrEmpty(_dataReceivedEventPacketTerminator))
                {
                    Thread thrd = new Thread(new ParameterizedThreadStart(SendInterruptData));
                    thrd.Start(_port.DotNetSerialPort.ReadExisting());
                    return;
                }

                // Complete packets are cut from the front of the buffer. With terminator "\r" and
                // buffer "AB\rCD\r E", "AB" and "CD" are raised and " E" waits for the next event;
                // back-to-back terminators raise empty strings.
                dataReceivedBuffer += _port.DotNetSerialPort.ReadExisting();
                int index = dataReceivedBuffer.IndexOf(_dataReceivedEventPacketTerminator);
                while (index >= 0)
                {
                    Thread thrd = new Thread(new ParameterizedThreadStart(SendInterruptData));
                    thrd.Start(dataReceivedBuffer.Substring(0, index));
                    dataReceivedBuffer = dataReceivedBuffer.Substring((index + _dataReceivedEventPacketTerminator.Length));
                    index = dataReceivedBuffer.IndexOf(_dataReceivedEventPacketTerminator);
                }
            }
        }

        private void SendInterruptDataBinary(object messageObj)
        {
            DataReceivedBinary?.Invoke((byte[])messageObj);

        }

        private void port_DataReceivedBinary(object sender, System.IO.Ports.SerialDataReceivedEventArgs e)
        {
            if ((_rThreshold > 0) && (DataReceivedBinary != null))
            {
                // BytesToRead is taken once, so bytes arriving during the loop wait for the next
                // event.
                int bytesToRead = _port.DotNetSerialPort.BytesToRead;

                // Process the byte
                if (_dataReceivedEventBinaryPacketTerminator == 0)
                {
                    // Terminator zero: the bytes counted above are forwarded as one array.
                    byte[] outbytes = new byte[bytesToRead];
                    for (int n = 0; n < bytesToRead; n++)
                    {
                        outbytes[n] = (byte)_port.DotNetSerialPort.ReadByte();
                    }
                    Thread thrd = new Thread(new ParameterizedThreadStart(SendInterruptDataBinary));
                    thrd.Start(outbytes);
                    return;
                }

                // Framed mode: bytes before a terminator go into oMemoryStream, and at the
                // terminator the collected bytes are raised without it and the stream is reset.
                // With terminator 0x0D, input 41 42 0D 43 raises {0x41, 0x42} and leaves 43
                // buffered.
                for (int n = 1; n <= bytesToRead; n++)
                {
                    byte aByte = (byte)_port.DotNetSerialPort.ReadByte();
                    if (aByte == _dataReceivedEventBinaryPacketTerminator)
                    {
                        // This is terminator so make byte array from stream n send event and reset the stream
                        byte[] results = new byte[oMemoryStream.Length];
                        oMemoryStream.Position = 0;
                        oMemoryStream.Read(results, 0, results.Length);
                        Thread thrd = new Thread(new ParameterizedThreadStart(SendInterruptDataBinary));
                        thrd.Start(results);
                        oMemoryStream.SetLength(0);
                        oMemoryStream.Position = 0;
                    }
                    else
                    {
                        oMemoryStream.WriteByte(aByte);
                    }
                }
            }
        }

        public void LogComment(string Comment)
        {
        }

        #region IDisposable Support

        private bool disposedValue = false; // To detect redundant calls

        /// <summary>
        /// Only the first call does work; later calls, including the finalizer's, just set
        /// disposedValue again.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                // The buffers are discarded only while the port is open. Both handlers are removed
                // whichever mode was active, and rThresholdInterruptSet is reset to match.
                if (disposing)
                {
                    if (_port.IsOpen) _port.DotNetSerialPort.DiscardInBuffer();
                    _port.DotNetSerialPort.DataReceived -= new System.IO.Ports.SerialDataReceivedEventHandler(this.port_DataReceived);
                    _port.DotNetSerialPort.DataReceived -= new System.IO.Ports.SerialDataReceivedEventHandler(this.port_DataReceivedBinary);
                    rThresholdInterruptSet = false;
                    if (_port.IsOpen) _port.DotNetSerialPort.DiscardOutBuffer();
                    _port.Close();
                    Port.Dispose();
                }
                // The packet stream is disposed on both the Dispose path and the finalizer path.
                oMemoryStream.Dispose();
            }

            disposedValue = true;
        }
        public void Dispose()
        {
            Dispose(true);
        }
        #endregion
    }
}
