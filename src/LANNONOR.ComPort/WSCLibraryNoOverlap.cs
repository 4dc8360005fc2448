using System;
using wsc.h;
using System.Runtime.InteropServices;
using System.Threading;
using System.Text;
using System.Management;
using System.Linq;
using System.IO;
using System.Diagnostics;
using System.Runtime.CompilerServices;


namespace LANNONOR.ComPort

{
	[ClassInterface(ClassInterfaceType.AutoDual)]
	[ComSourceInterfaces(typeof(IwwCOMEvents))]
	[Guid("9F2FE963-908C-4C61-901E-FA445DEAAA70")]
	public class WSCLibraryNoOverlap : ILibrary, IDisposable
	{
		protected WSCPort _port;
		protected Logger Logger;
		private bool _dataReceivedEventBinary;
		private PortStatus _portStatus;
		private Thread rxDataThread;
		/// <summary>
		/// Volatile because the receive thread reads it on every pass while other threads change
		/// it.
		/// </summary>
		protected volatile int _rThreshold;
		private const int readLoopTimeout = 2000;
		private const int SioTimeout = wwsc_h.WSC_TIMEOUT;
		private bool _timedOut;

		private bool _log;
		private bool _ShowAsciiOfBinaryInLog;

		//Define a delegate
		private delegate void delDataReceived(string Data);
		private delegate void delDataReceivedBinary(byte[] data);

		/// <summary>
		/// Single-byte code page, so each received byte becomes one character and text written by
		/// Write goes out as one byte per character.
		/// </summary>
		Encoding wind1252 = Encoding.GetEncoding(1252);
		public WSCLibraryNoOverlap()
		{
			_port = new WSCPort();
		}

		~WSCLibraryNoOverlap()
		{  
			// Dispose is guarded by disposedValue, so running it again from the finalizer after an
			// explicit Dispose does nothing. The finalizer closes only the port, and leaves the
			// Logger, which may already be finalized, alone.
			Dispose(false);
		}

		public byte DataReceivedEventBinaryPacketTerminator { get; set; } = 0;

		public string DataReceivedEventPacketTerminator { get; set; }

		#region Public properties and methods
		public IPort Port => _port;

		public bool DataReceivedEventBinary
		{
			get
			{
				return _dataReceivedEventBinary;
			}
			set
			{
				_dataReceivedEventBinary = value;
				RThreshold = RThreshold;
			}
		}

		public PortStatus PortStatus
		{
			get     
			{
				// The lookup runs only until a device is found. The last matching entry wins, and
				// if none matches the result stays null and the query runs again on the next
				// access.
				if (_portStatus == null)
				{
					// Matches device captions that contain the port name in parentheses, e.g. "...
					// (COM3)".
					using (var searcher = new ManagementObjectSearcher(@"root\CIMV2", "SELECT * FROM Win32_PnPEntity where caption like '%(" + EscapeWql(_port.PortName) + ")%'"))
					{
						foreach (ManagementBaseObject obj in searcher.Get().Cast<ManagementBaseObject>())
						{
							_portStatus = new PortStatus { DeviceManagerName = obj.Properties["Name"].Value.ToString(), Manufacturer = obj.Properties["Manufacturer"].Value?.ToString(), DeviceID = obj.Properties["DeviceID"].Value.ToString(), PortAvailable = true };
						}
					}
				} 

				return _portStatus;
			}
		}

		private static string EscapeWql(string value)
		{
			if (string.IsNullOrEmpty(value))
			{
				return "";
			}
			// Backslash and quote are escaped for the WQL string literal, and [, % and _ are
			// bracketed so LIKE treats them literally. For example, "COM_1" becomes "COM[_]1".
			return value.Replace("\\", "\\\\").Replace("'", "\\'").Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]");
		}

		public void LogParameters()
		{
			if (Log)
			{
				LogComment("Port:       " + _port.PortName);
				LogComment("Baud:       " + _port.BaudRate.ToString());
				LogComment("Stop Bits:  " + _port.StopBits.ToString());
				LogComment("DTR:        " + _port.DtrEnable.ToString());
				LogComment("RTS:        " + _port.RtsEnable.ToString());
				LogComment("Overlapped: " + _port.OverlappedIO.ToString());
				var p =  this.PortStatus;
				LogComment("Mfgr:      " + p?.Manufacturer);
				LogComment("Device ID: " + p?.DeviceID);
			}
		}


		public virtual int RThreshold
		{
			set
			{
				// The receive thread starts only when the value goes from 0 to a positive value.
				// Whether it is the binary or text loop is fixed at that moment, so
				// DataReceivedEventBinary and the handlers must be set before RThreshold.
				if (value > 0 && _rThreshold == 0)
				{
					if (Log)
					{
						LogComment(string.Format("RThreshold set to {0}.  It was {1}", value, _rThreshold));
					}
					_rThreshold = value;
					// The loop exits immediately if no handler for its event is subscribed yet,
					// and it does not restart until RThreshold goes back to 0 and then above 0
					// again.
					rxDataThread = DataReceivedEventBinary ? new Thread(WaitForDataBinary) : new Thread(WaitForData);
					rxDataThread.Start();
					return;
				}
				if (value == 0 && _rThreshold > 0)
				{
					if (Log)
					{
						LogComment(string.Format("RThreshold set to {0}.  It was {1}", value, _rThreshold));
					}
					_rThreshold = value;
					if (rxDataThread.ThreadState == System.Threading.ThreadState.Running)
					{
						rxDataThread.Abort();
					}
					return;
				}
				// Changing from one positive value to another only updates the field; the running
				// loop picks it up on its next wait.
				if (value != _rThreshold)
				{
					if (Log)
					{
						LogComment(string.Format("RThreshold set to {0}.  It was {1}", value, _rThreshold));
					}
					_rThreshold = value;
				}
			}

			get
			{
				return _rThreshold;
			}

		}

		// These are declared in ILibrary as events, but you can't fire events through interfaces, so I declare them here. Since I declare these, I don't have to declare these in ILibrary
		public virtual event Library.delDataReceivedBinary DataReceivedBinary;

		public virtual event Library.delDataReceived DataReceived;

		/// <summary>
		/// If RThreshold goes above 0 this thread starts running
		/// When the serial port receives RThreshold bytes of data a DataReceived event is fired in a separate thread
		/// </summary>
		private void WaitForData()
		{
			string rxData = "";


			while (_rThreshold > 0 && DataReceived != null)
			{
				// SioRxWait gives up after readLoopTimeout (2000 ms), so the loop re-checks
				// _rThreshold and the handler at least every 2 s; after RThreshold is set to 0 the
				// thread ends within about that time, even without the abort.
				var rCount = wwsc_h.SioRxWait(_port.HardwarePortNumber, _rThreshold, readLoopTimeout);
				// _rThreshold is checked again because it may have dropped to 0 during the wait;
				// data that arrives after a stop is not dispatched.
				if (rCount > 0 && _rThreshold > 0)
				{
					byte[] ba = new byte[rCount];

					unsafe
					{
						fixed (byte* pBytes = ba)
						{
							wwsc_h.SioGets(_port.HardwarePortNumber, pBytes, rCount);
						}
					}

					if (string.IsNullOrEmpty(DataReceivedEventPacketTerminator))
					{
						if (Log)
						{
							Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "WaitForData", wind1252.GetString(ba, 0, rCount));
						}
						// Each event runs on its own new thread, so handlers may run concurrently
						// and nothing fixes the order in which they finish.
						Thread td = new Thread(SendInterruptData);
						td.Start(wind1252.GetString(ba, 0, rCount)); // raises the data received event, passes string the event
					}
					else
					{
						// rxData carries any unterminated tail across reads. With terminator
						// "\r\n" and rxData "AB\r\nC", "AB" is raised (terminator removed) and
						// rxData becomes "C".
						rxData = rxData + wind1252.GetString(ba, 0, rCount);
						var ind = rxData.IndexOf(DataReceivedEventPacketTerminator);
						while (ind >= 0)
						{
							if (Log)
							{
								Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "WaitForData " + string.Format("{0:X}", DataReceivedEventPacketTerminator), rxData.Substring(0, ind + 1));
							}
							Thread td = new Thread(SendInterruptData);
							td.Start(rxData.Substring(0, ind)); // raises the data received event, passes string the event
							rxData = rxData.Substring(ind + DataReceivedEventPacketTerminator.Length);
							ind = rxData.IndexOf(DataReceivedEventPacketTerminator);
						}
					}
				}
			}

		}

		/// <summary>
		/// If RThreshold goes above 0 this thread starts running
		/// When the serial port receives RThreshold bytes of data a DataReceived event is fired in a separate thread
		/// </summary>
		private void WaitForDataBinary()
		{
			MemoryStream packet = new MemoryStream();
			while (_rThreshold > 0 && DataReceivedBinary != null)
			{
				var readCount = wwsc_h.SioRxWait(_port.HardwarePortNumber, _rThreshold, readLoopTimeout);
				if (readCount > 0 && _rThreshold > 0)
				{
					var readLength = 0;
					byte[] readBuffer = new byte[readCount];
					unsafe
					{
						fixed (byte* pBytes = readBuffer)
						{
							readLength = wwsc_h.SioGets(_port.HardwarePortNumber, pBytes, readCount);
						}
					}

					// A terminator of 0 means every chunk is raised as it is read, so the byte
					// 0x00 itself can never act as a packet terminator.
					if (DataReceivedEventBinaryPacketTerminator == 0)
					{
						if (Log)
						{
							Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "WaitForDataB", readBuffer);
						}
						var th = new Thread(SendInterruptDataBinary);
						th.Start(readBuffer); // raises the data received event, passes string the event

					}
					else
					{
						for (int i = 0; i < readLength; i++)
						{
							var inputVal = readBuffer[i];
							if (inputVal == DataReceivedEventBinaryPacketTerminator)
							{
								// The packet excludes the terminator byte. Two terminators in a
								// row raise an empty array, and bytes after the last terminator
								// stay in packet for the next read.
								var b = new byte[packet.Length];
								packet.Position = 0L;
								packet.Read(b, 0, b.Length);
								if (Log)
								{
									var c = new byte[packet.Length + 1];
									Array.Copy(b,c, packet.Length);
									c[c.Length - 1] = inputVal;
									Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "WaitForDataB " + string.Format("{0:X}", DataReceivedEventBinaryPacketTerminator), c);
								}
								var th = new Thread(SendInterruptDataBinary);
								th.Start(b); // raises the data received event, passes string the event
								// The stream is reset only after b has been handed off, so b never
								// shares storage with the next packet.
								packet.SetLength(0L);
								packet.Position = 0L;

							}
							else
							{
								packet.WriteByte(inputVal);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Runs on a worker thread. DataReceived is read at call time, so data that arrives after
		/// the last handler is removed is dropped.
		/// </summary>
		public void SendInterruptData(object Data)
		{
			DataReceived?.Invoke((string)Data);
		}

		public void SendInterruptDataBinary(object Data)
		{
			DataReceivedBinary?.Invoke((byte[])Data);
		}

		public bool TimedOut
		{
			get
			{
				return _timedOut;
			}
		}

		public bool Log
		{
			get
			{
				return _log;
			}
			set
			{
				// The log file is created on first enable using the current PortName, so PortName
				// should be set before logging is turned on. If it cannot be created, the exception
				// leaves Log off.
				if (value && Logger == null)
				{
					Logger = new Logger(_port.PortName);
					Logger.ShowAsciiOfBinaryInLog = ShowAsciiOfBinaryInLog;
				}
				_log = value;
			}
		}

		public bool ShowAsciiOfBinaryInLog
		{
			get { return _ShowAsciiOfBinaryInLog; }
			set
			{
				_ShowAsciiOfBinaryInLog = value;
				if (Logger != null)
				{
					Logger.ShowAsciiOfBinaryInLog = _ShowAsciiOfBinaryInLog;
				}
			}
			
		}


		/// <summary>
		/// Clears the input buffer
		/// </summary>
		public void DiscardInbuffer()
		{
			if (Log)
			{
				Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "DiscardInBuffer","");
			}
			wwsc_h.SioRxClear(_port.HardwarePortNumber);
		}

		/// <summary>
		/// Clears the output buffer
		/// </summary>
		public void DiscardOutBuffer()
		{
			if (Log)
			{
				Logger.Log(LANNONOR.ComPort.Logger.Direction.tx, "DiscardOutBuffer", "");
			}
			wwsc_h.SioTxClear(_port.HardwarePortNumber);
		}

		/// <summary>
		/// Read a number of bytes, but don't wait for the bytes to be present
		/// In other words if ReadWait(10) is called, but only two bytes are avaliable then only two bytes are read
		/// </summary>
		/// <param name="cnt">Up to I number of bytes to read</param>
		/// <returns>Returns a string of text</returns>
		public string Read(int cnt)
		{
			string retVal;

			_timedOut = false;
			// Waits up to ReadTimeout for at least one byte, then takes at most cnt of whatever is
			// queued without waiting for more.
			if (wwsc_h.SioRxWait(_port.HardwarePortNumber, 1, _port.ReadTimeout) == SioTimeout)
			{
				_timedOut = true;
				return "";
			}
			var rB = new byte[cnt];

			unsafe
			{
				fixed (byte* pBytes = rB)
				{
					var rC = wwsc_h.SioGets(_port.HardwarePortNumber, pBytes, cnt);
					if (rC == 0)
					{
						return "";
					}
					if (Log)
					{
						Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "Read ", wind1252.GetString(rB, 0, rC));
					}
					retVal = wind1252.GetString(rB, 0, rC);
				}
			}
			return retVal;
		}

		/// <summary>
		/// Read a number of bytes, but don't wait for the bytes to be present
		/// In other words if ReadWait(10) is called, but only two bytes are avaliable then only two bytes are read
		/// </summary>
		/// <param name="cnt">Up to I number of bytes to read</param>
		/// <returns>Returns a byte array</returns>
		public byte[] ReadBinary(int cnt)
		{
			byte[] retVal;
			_timedOut = false;
			if (wwsc_h.SioRxWait(_port.HardwarePortNumber, 1, _port.ReadTimeout) == SioTimeout)
			{
				_timedOut = true;
				return new byte[0];
			}
			var rB = new byte[cnt];

			unsafe
			{
				fixed (byte* pBytes = rB)
				{
					var rC = wwsc_h.SioGets(_port.HardwarePortNumber, pBytes, cnt);
					if (rC == 0)
					{
						return new byte[0];
					}

					Array.Resize<byte>(ref rB, rC);
					if (Log)
					{
						Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadBinary", rB);
					}
					retVal = rB;
				}
			}
			return retVal;
		}

		/// <summary>
		/// Reads from the com port until a certain character is received.
		/// </summary>
		/// <param name="To">"This character or text is the end point if the read operation.</param>
		/// <returns>A string with the text read</returns>
		public string ReadTo(string To)
		{
			string retVal;
			_timedOut = false;
			var rB = new byte[1024];
			unsafe
			{
				fixed (byte* pBytes = rB)
				{
					// Only the first character of To is used as the terminator, and an empty To
					// throws before anything is read. A return of 0 is treated as a timeout.
					var rC = wwsc_h.SioGetsC(_port.HardwarePortNumber, pBytes, 1024, _port.ReadTimeout, To[0]);
					if (rC == 0)
					{
						_timedOut = true;
						return "";
					}
					if (rC < 0)
					{
						throw new Exception("ReadTo SioGetsC " + wwsc_h.ErrorText(rC));
					}

					if (Log)
					{
						Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadTo " + To, wind1252.GetString(rB, 0, rC));
					}
					// rC includes the terminator, so the last byte is dropped. For example, "OK\r"
					// read with "\r" returns "OK".
					retVal = wind1252.GetString(rB, 0, rC - 1);
				}
			}
			return retVal;
		}

		/// <summary>
		/// Reads from the com port until a certain byte is received.
		/// </summary>
		/// <param name="To">"This character or text is the end point if the read operation.</param>
		/// <returns>A byte array with the binary data of the text read</returns>
		public byte[] ReadToBinary(byte To)
		{
			byte[] retVal;
			_timedOut = false;
			var rB = new byte[1024];
			unsafe
			{
				fixed (byte* pBytes = rB)
				{
					var rC = wwsc_h.SioGetsC(_port.HardwarePortNumber, pBytes, 1024, _port.ReadTimeout, To);
					if (rC == 0)
					{
						_timedOut = true;
						if (Log)
						{
							Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadToBinary  " + string.Format("{0:X}", To), "");
						}
						return new byte[0];
					}
					if (Log)
					{
						Array.Resize<byte>(ref rB, rC);
						Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadToBinary " + string.Format("{0:X}", To), rB);
					}
					// Drops the terminator byte that rC counts; the log above shows it included.
					Array.Resize<byte>(ref rB, rC - 1);
					retVal = rB;
				}
			}
			return retVal;
		}
		/// <summary>
		/// Reads a number of bytes from the com port, waiting until those bytes are available. The <see cref="ReadTimeout"/> property defines how long the function will wait
		/// </summary>
		/// <param name="cnt">The amount of bytes to read in</param>
		/// <returns>A string with the results</returns>
		public string ReadWait(int cnt)
		{
			string retVal;

			// On timeout, whatever is already queued is still read and returned. TimedOut is then
			// true whenever fewer than cnt bytes came back.
			_timedOut = false;
			if (wwsc_h.SioRxWait(_port.HardwarePortNumber, cnt, _port.ReadTimeout) == SioTimeout)
			{
				if (wwsc_h.SioRxQue(_port.HardwarePortNumber) == 0)
				{
					if (Log)
					{
						Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadWait", "");
					}
					_timedOut = true;
					return "";
				}
			}
			var rB = new byte[cnt];
			unsafe
			{
				fixed (byte* pBytes = rB)
				{
					var rC = wwsc_h.SioGets(_port.HardwarePortNumber, pBytes, cnt);
					if (rC < cnt)
					{
						_timedOut = true;
					}

					if (rC == 0)
					{
						return "";
					}
					if (Log)
					{
						Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadWait", wind1252.GetString(rB, 0, rC));
					}
					retVal = wind1252.GetString(rB, 0, rC);
				}
			}
			return retVal;

		}

		/// <summary>
		/// Reads a number of bytes from the com port, waiting until those bytes are available. The <see cref="ReadTimeout"/> property defines how long the function will wait
		/// </summary>
		/// <param name="cnt">The amount of bytes to read in</param>
		/// <returns>A byte array with the results</returns>
		public byte[] ReadWaitBinary(int cnt)
		{
			byte[] retVal;
			_timedOut = false;
			var RW = wwsc_h.SioRxWait(_port.HardwarePortNumber, cnt, _port.ReadTimeout);
			// Partial data after a timeout is returned rather than discarded; only an empty queue
			// counts as a full timeout.
			if (RW == SioTimeout && wwsc_h.SioRxQue(_port.HardwarePortNumber) == 0)
			{
				if (Log)
				{
					Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadWaitBinary", "");
				}
				_timedOut = true;
				return new byte[0];
			}

			var rB = new byte[cnt];
			unsafe
			{
				fixed (byte* pBytes = rB)
				{
					var rC = wwsc_h.SioGets(_port.HardwarePortNumber, pBytes, cnt);
					if (rC < cnt)
					{
						_timedOut = true;
					}
					if (rC == 0)
					{
						if (Log)
						{
							Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadWaitBinary", "");
						}
						return new byte[0];
					}

					Array.Resize(ref rB, rC);
					if (Log)
					{
						Logger.Log(LANNONOR.ComPort.Logger.Direction.rx, "ReadWaitBinary", rB);
					}
					retVal = rB;
				}
			}
			return retVal;
		}

		/// <summary>
		/// Returns all possible values a byte can have
		/// </summary>
		/// <returns>A string with the results</returns>
		public string returnall()
		{
			string retVal = "";
			// Builds 256 characters with codes 0 to 255 in order.
			for (int ch = 0; ch < 256; ch++)
			{
				retVal = retVal + ((char)(ch)).ToString();
			}
			return retVal;
		}

		/// <summary>
		/// Writes text out the com port
		/// </summary>
		/// <param name="s">Text to be written out</param>
		public void Write(string s)
		{
			if (Log)
			{
				Logger.Log(LANNONOR.ComPort.Logger.Direction.none, "Write", s);
			}
			WriteBinary(wind1252.GetBytes(s));
		}

		/// <summary>
		/// Writes binary data out the com port
		/// </summary>
		/// <param name="b">Binary data to be written out</param>
		public virtual void WriteBinary(byte[] b)
		{

			unsafe
			{
				fixed (byte* pBytes = b)
				{
					if (Log)
					{
						Logger.Log(LANNONOR.ComPort.Logger.Direction.tx, "WriteBinary", b);
					}
					var ret = wwsc_h.SioPuts(_port.HardwarePortNumber, pBytes, b.Length);
					if (ret < 0)
					{
						throw new Exception("WriteBinary SioPuts " + wwsc_h.ErrorText(ret));
					}
				}
			}


		}

		/// <summary>
		/// Writes a single character out the buffer
		/// </summary>
		/// <param name="aChar">Character to write.</param>
		public void WriteByte(byte aChar)
		{
			if (Log)
			{
				Logger.Log(LANNONOR.ComPort.Logger.Direction.tx, "WriteByte", new byte[]{aChar});
			}
			var ret = wwsc_h.SioPutc(_port.HardwarePortNumber, aChar);
			if (ret < 0)
			{
				throw new Exception("WriteByte SioPutc " + wwsc_h.ErrorText(ret));
			}
		}


		public void LogComment(string Comment)
		{
			if (Log)
			{
				Logger.Log(LANNONOR.ComPort.Logger.Direction.none, "LogComment", Comment.Trim());
			}
		}

		#region IDisposable Support
		private bool disposedValue = false;

		protected virtual void Dispose(bool disposing)
		{
			if (!disposedValue)
			{

				if (disposing)
				{
					// The receive loop is stopped before the port is disposed, so it does not keep
					// calling the driver on a closed port.
					RThreshold = 0;
					if (Log)
					{
						LogComment("Disposing");
						Logger.Dispose();
					}
				}
				_port.Dispose();

				disposedValue = true;
			}
		}

		public void Dispose()
		{
			Dispose(true);
		}
		#endregion
		#endregion
	}

	public static class extensions{
		public static byte[] GetBytes(this string str)
		{
		    // Only the low 8 bits of each char are kept, so characters above 255 lose their high
		    // byte.
		    byte[] bytes = new byte[str.Length];
		    char[] chars = str.ToCharArray();
		    for (int index = 0; index < str.Length; index++)
		    {
		        bytes[index] = (byte)chars[index];
		    }
		    return bytes;
		}
	}

	public class Logger : IDisposable
	{

		public bool ShowAsciiOfBinaryInLog { get; set; }

		DateTime lastLogTime = DateTime.Now;
		public enum Direction
		{ 
			tx,
			rx,
			none
		}

		string fileName;
		const int MethodLength = 16;
		StreamWriter sw;

		public Logger(string PortName)
		{
			// Create a folder if it doesn't exist
			DirectoryInfo DI = new DirectoryInfo("tmp");
			DI.Create();
			fileName = Path.Combine("tmp",PortName + "_Log.txt");
			sw = openFile(fileName);
			if (sw == null)
			{
				var i = 1;
				// Tries "<port>_Log_2.txt", "_Log_3.txt" and so on while each file is in use; a
				// folder that cannot be written to ends the loop with openFile's exception.
				while (sw == null)
				{
					i++;
					fileName = Path.Combine("tmp",string.Format("{0}_Log_{1}.txt",PortName, i));
					sw = openFile(fileName);
				}
			}
		}

		StreamWriter openFile(string Name)
		{
			StreamWriter retVal = null;
			try
			{
				retVal = File.AppendText(fileName);
			}
			catch (IOException)
			{
				// In use by another writer: the caller tries the next name.
			}
			return retVal;
		}
		~Logger()
		{
			Dispose(false);
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		public void Log(Direction D, string Method, string Data)
		{
			DateTime dt = DateTime.Now;
			string Dir = D == Direction.none ? "  " : D.ToString();
			// A blank line separates entries more than one second apart.
			if (dt.Subtract(lastLogTime).TotalSeconds > 1)
			{
				sw.WriteLine("");
			}
			// The method name is padded or cut to exactly MethodLength (16) characters so the data
			// columns line up.
			sw.WriteLine(string.Format("{0:yy-MM-dd HH:mm:ss.ff} {1} {2} {3}",dt, Dir, Method.PadRight(MethodLength).Substring(0, MethodLength ), Data));
			lastLogTime = dt;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		public void Log(Direction D, string Method, byte[] Data)
		{
			DateTime dt = DateTime.Now;
			string Dir = D == Direction.none ? "" : D.ToString();
			if (dt.Subtract(lastLogTime).TotalSeconds > 1)
			{
				sw.WriteLine("");
			}
			// Bytes are written as space-separated hex, e.g. { 0x41, 0x0D } becomes "41 0D".
			sw.WriteLine(string.Format("{0:yy-MM-dd HH:mm:ss.ff} {1} {2} {3}",dt, Dir, Method.PadRight(MethodLength).Substring(0, MethodLength), BitConverter.ToString(Data).Replace("-", " ")));
			ByteString(Data);
			lastLogTime = dt;

		}

		void ByteString(byte[] Data)
		{
			if (!ShowAsciiOfBinaryInLog)
			{
				return;
			}
			StringBuilder ascii = new StringBuilder();
			foreach (var c in Encoding.UTF8.GetString(Data).ToCharArray())
			{
				ascii.Append(c.ToString() + "  ");
			}
			// The character view is indented with spaces so it sits below the hex data of the line
			// above. Each character is followed by two spaces to match the width of a hex byte
			// plus its separator.
			sw.WriteLine(new string(' ', 41) + " " + ascii.ToString());
		}
		#region IDisposable Support
		private bool disposedValue = false; // To detect redundant calls

		protected virtual void Dispose(bool disposing)
		{
			if (!disposedValue)
			{
				if (disposing)
				{
					sw.Dispose();
				}

				disposedValue = true;
			}
		}

		public void Dispose()
		{
			Dispose(true);
		}
		#endregion
	}


	public class IO_SerialPort : IPort, IDisposable
	{
		public System.IO.Ports.SerialPort DotNetSerialPort;

		public IO_SerialPort()
		{
			DotNetSerialPort = new System.IO.Ports.SerialPort();
			// Default read timeout of 1000 ms.
			DotNetSerialPort.ReadTimeout = 1000;
		}
		public int BaudRate
		{
			get
			{
				return DotNetSerialPort.BaudRate;
			}

			set
			{
				DotNetSerialPort.BaudRate = value;
			}
		}

		public string PortName
		{
			get
			{
				return DotNetSerialPort.PortName;
			}

			set
			{
				DotNetSerialPort.PortName = value;
			}
		}

		public int PortNumber
		{
			get
			{
				// Assumes a name of the form "COM<n>", e.g. "COM12" gives 12; any other form
				// throws.
				return int.Parse(DotNetSerialPort.PortName.Substring(3));
			}
			set
			{
				DotNetSerialPort.PortName = "COM" + value.ToString();
			}
		}

		public double StopBits
		{
			get
			{
				if (DotNetSerialPort.StopBits == System.IO.Ports.StopBits.None)
				{
					return 0;
				}
				else if (DotNetSerialPort.StopBits == System.IO.Ports.StopBits.One)
				{
					return 1;
				}
				else if (DotNetSerialPort.StopBits == System.IO.Ports.StopBits.OnePointFive)
				{
					return 1.5;
				}
				else if (DotNetSerialPort.StopBits == System.IO.Ports.StopBits.Two)
				{
					return 2;
				}
				else
				{
					throw new Exception("Invalid StopBits setting: " + DotNetSerialPort.StopBits.ToString());
				}
			}

			set
			{
				// Only 0, 1, 1.5 and 2 are accepted; any other value throws and leaves the setting
				// unchanged.
				if (value == 0)
				{
					DotNetSerialPort.StopBits = System.IO.Ports.StopBits.None;
				}
				else if (value == 1)
				{
					DotNetSerialPort.StopBits = System.IO.Ports.StopBits.One;
				}
				else if (value == 1.5)
				{
					DotNetSerialPort.StopBits = System.IO.Ports.StopBits.OnePointFive;
				}
				else if (value == 2)
				{
					DotNetSerialPort.StopBits = System.IO.Ports.StopBits.Two;
				}
				else
				{
					throw new Exception("Invalid StopBits setting: " + value.ToString());
				}

			}
		}

		public bool IsOpen
		{
			get
			{
				return DotNetSerialPort.IsOpen;
			}
		}

		public int ReadTimeout
		{
			get
			{
				return DotNetSerialPort.ReadTimeout;
			}

			set
			{
				DotNetSerialPort.ReadTimeout = value;
			}
		}

		public bool RtsEnable
		{
			get
			{
				return DotNetSerialPort.RtsEnable;
			}

			set
			{
				DotNetSerialPort.RtsEnable = value;
			}
		}

		public bool DtrEnable
		{
			get
			{
				return DotNetSerialPort.DtrEnable;
			}

			set
			{
				DotNetSerialPort.DtrEnable = value;
			}
		}

		public bool OverlappedIO => true;

		public void Close()
		{
			DotNetSerialPort.Close();
		}

		public void Open()
		{
			DotNetSerialPort.Open();
		}


		#region IDisposable Support
		private bool disposedValue = false;

		protected virtual void Dispose(bool disposing)
		{
			if (!disposedValue)
			{

				if (disposing)
				{
					if (IsOpen)
					{
						DotNetSerialPort.DiscardOutBuffer();
						DotNetSerialPort.DiscardOutBuffer();
						DotNetSerialPort.Close();
					}
					DotNetSerialPort.Dispose();
				}

				disposedValue = true;
			}
		}


		public void Dispose()
		{
			Dispose(true);
		}
		#endregion

	}

}
