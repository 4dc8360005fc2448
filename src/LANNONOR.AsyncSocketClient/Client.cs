/*
 * Keeps one TCP connection to a host given as text: it resolves the host, connects with or without
 * blocking, and then keeps a receive loop running in which each completed read starts the next
 * one. Received bytes, connects, disconnects, send errors and power resume reach subscribers as
 * events. Most of these events are raised on a new thread each, so those handlers don't hold up
 * the loop. Connect must come before Send, which does nothing while not connected. Disconnect,
 * Dispose, power suspend and a peer close all end the connection through the same Disconnect path.
 */
using System;
using System.Linq;
using System.Net.Sockets;
using System.Net;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Text;
using LANNONOR.UtilFunctions.IP;
using System.Threading;
using LANNONOR.UtilFunctions;

namespace LANNONOR.AsyncSocketClient
{
    /// <summary>
    /// This custom socket client class was setup to spawn data that was received as events on a seperate thread to allow the thread that
    /// that the socket connection to continue to poll for data based on a user defined timeout.  This improves overall data throughput and does
    /// eliminate any possible data loss that can occur with synchronizing the reception of events with the polling the data.
    /// The reason for building this in C# is also to facilitate alternate implementations of this customized class in C or C++.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComSourceInterfaces(typeof(IwwCOMEvents))]
    [Guid("AD4A3067-4265-4309-9BAB-27E90FFF060B")]
    public class Client : IDisposable
    {
        /// <summary>
        /// Set true only once a connect has succeeded, in Connect or in OnConnect, and set false
        /// only by Disconnect; Send, SendBinary and Disconnect all test it.
        /// </summary>
        private bool _connected;
        private string _connectErrorMessage;
        /// <summary>
        /// The trimmed text given to Connect, port part included, which Reconnect passes back to
        /// Connect unchanged.
        /// </summary>
        private string _host;
        private IPAddress _IPAddress;

        /// <summary>
        /// Shared by every receive: one read fills at most 4096 bytes, so a longer burst arrives as
        /// several events, and the next read reuses this same array.
        /// </summary>
        private byte[] rxBuf = new byte[4096];
        private Socket socket;

        public delegate void delDataReceived(string Data);
        public delegate void delDataReceivedBinary(byte[] data);
        public delegate void delOnConnectOrDisconnect();
        public delegate void delOnErrorDisconnect();
        public delegate void delOnPowerModeResume();
        public delegate void delOnSendError(string ErrorMessage);

        public event delDataReceived DataReceived;
        public event delDataReceivedBinary DataReceivedBinary;
        public event delOnConnectOrDisconnect OnConnectOrDisconnect;
        public event delOnErrorDisconnect OnErrorDisconnect;
        public event delOnPowerModeResume OnPowerModeResume;

        public event delOnSendError OnSendError;

        public bool Connected
        {
            get { return _connected; }
        }

        public string Host
        {
            get { return _host; }
        }

        public string ConnectErrorMessage
        {
            get { return _connectErrorMessage; }
        }

        public IPAddress IPAddress
        {
            get { return _IPAddress; }
        }

        /// <summary>
        /// When true, Connect starts a non-blocking connect and returns before it finishes, and
        /// OnConnect sets Connected later; when false, Connect waits up to 4000 ms.
        /// </summary>
        public bool AsyncConnect { get; set; }

        /// <summary>
        /// Unlike the delegate events, this one runs synchronously on the receive callback thread,
        /// before the next read is started.
        /// </summary>
        public event EventHandler OnDataReceived;

        ~Client()
        {
            // Runs on the finalizer thread and only closes the socket if a connection is still
            // marked open.
            Disconnect();
        }

        public bool Connect(string host)
        {
            _host = host.Trim();
            _connectErrorMessage = null;
            // A connection already open is closed before a new socket replaces it, and closing it
            // may itself raise OnConnectOrDisconnect.
            Disconnect();
            socket = new Socket(AddressFamily.InterNetworkV6, SocketType.Stream, ProtocolType.Tcp);
            try
            {
                // The socket is IPv6 and this lets it reach IPv4 hosts too, so a host of either
                // family connects; the empty catch lets Connect carry on where the option is refused.
                socket.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, false);
            }
            catch
            {
            }
            // Port 23 is the default; a port parsed from the host text replaces it, e.g. a parsed
            // port of 8080 gives an endpoint on 8080.
            int port = 23;
            ParseIPAddress tmphost = new ParseIPAddress();
            tmphost.Parse(_host);
            host = tmphost.HostWithoutPort;
            if (tmphost.Port.HasValue)
            {
                port = tmphost.Port.Value;
            }
            if (tmphost.IPAddress != null)
            {
                _IPAddress = tmphost.IPAddress;
            }
            // No literal address was parsed, so the name goes to DNS; a lookup failure or an empty
            // address list ends Connect with false and a message in ConnectErrorMessage.
            if (tmphost.IPAddress == null)
            {
                IPHostEntry hostEntry;
                try
                {
                    hostEntry = Dns.GetHostEntry(host);
                }
                catch (Exception ex)
                {
                    _connectErrorMessage = string.Concat("GetHostEntry(", host, "): ", ExceptionExtensions.WalkExceptionMessages(ex));
                    if (OnConnectOrDisconnect != null)
                    {
                        // A failure is still announced through OnConnectOrDisconnect, so handlers
                        // read Connected and ConnectErrorMessage to tell the cases apart.
                        Thread tmpThread = new Thread(ConnectOrDisconnect);
                        tmpThread.Start();
                    }
                    return false;
                }
                if (hostEntry.AddressList.Length > 0)
                {
                    // Preference order is the first IPv4 address, else the first IPv6 address,
                    // else the list's first entry; e.g. a list of [IPv6 a, IPv4 b] picks b, which
                    // the dual-mode socket can still reach.
                    _IPAddress = hostEntry.AddressList.FirstOrDefault(x => x.AddressFamily == AddressFamily.InterNetwork);
                    if (_IPAddress == null)
                    {
                        _IPAddress = hostEntry.AddressList.FirstOrDefault(x => x.AddressFamily == AddressFamily.InterNetworkV6);
                    }
                    if (_IPAddress == null)
                    {
                        _IPAddress = hostEntry.AddressList[0];
                    }
                }
                else
                {
                    _connectErrorMessage = "Cannot resolve " + host;
                    if (OnConnectOrDisconnect != null)
                    {
                        Thread tmpThread = new Thread(ConnectOrDisconnect);
                        tmpThread.Start();
                    }
                    return false;
                }
            }
            IPEndPoint ep = new IPEndPoint(_IPAddress, port);
            if (AsyncConnect)
            {
                // In this branch Connect returns true before the outcome is known; OnConnect
                // records success or a failure message later.
                socket.Blocking = false;
                AsyncCallback onconnect = OnConnect;
                socket.BeginConnect(ep, onconnect, socket);
            }
            else
            {
                // Waits up to 4000 ms and raises nothing on a timeout or refusal, so the result is
                // read from socket.Connected.
                SocketExtensions.Connect(socket, ep, 4000);
                if (!socket.Connected)
                {
                    _connectErrorMessage = "Host did not respond";
                    if (OnConnectOrDisconnect != null)
                    {
                        Thread tmpThread = new Thread(ConnectOrDisconnect);
                        tmpThread.Start();
                    }
                    return false;
                }
                _connected = true;
                // Starts the receive loop that OnRxData keeps going.
                SetupRecieveCallback(socket);
            }
            // Removed before it is added, so repeated connects hold one handler, which Dispose removes.
            SystemEvents.PowerModeChanged -= OnPowerModeChange;
            SystemEvents.PowerModeChanged += OnPowerModeChange;
            // Reached both after a blocking success and after an async start, the latter before
            // the connection is up.
            if (OnConnectOrDisconnect != null)
            {
                Thread tmpThread = new Thread(ConnectOrDisconnect);
                tmpThread.Start();
            }
            return true;
        }

        /// <summary>
        /// Disconnects on the caller's thread, then connects again on a background thread after
        /// MSDelay ms using the stored host text; the bool from Connect is discarded, so the
        /// outcome shows only through Connected and the events.
        /// </summary>
        public void Reconnect(int MSDelay=0)
        {
            this.Disconnect();
            new Thread(() =>
            {
                Thread.CurrentThread.IsBackground = true;
                if (MSDelay > 0)
                {
                    Thread.Sleep(MSDelay);
                }
                this.Connect(_host);
            }).Start();
        }

        /// <summary>
        /// Completion callback of BeginConnect, with the socket carried as AsyncState; EndConnect
        /// errors are swallowed because handler.Connected decides the outcome.
        /// </summary>
        private void OnConnect(IAsyncResult ar)
        {
            Socket handler = (Socket)ar.AsyncState;
            try
            {
                handler.EndConnect(ar);
            }
            catch (SocketException)
            {
            }
            if (handler.Connected)
            {
                // Blocking again once connected, so Send sends all of its data.
                handler.Blocking = true;
                SetupRecieveCallback(handler);
                _connected = true;
            }
            else
            {
                // A failure here only sets the message; no event is raised.
                _connectErrorMessage = "Connection Failed";
            }
        }

        /// <summary>
        /// Does nothing unless a connection is marked open, so a second call raises
        /// OnConnectOrDisconnect no more than once.
        /// </summary>
        public void Disconnect()
        {
            if (socket != null && _connected)
            {
                // A connection the peer reset is no longer connected and can't be shut down.
                if (socket.Connected)
                    socket.Shutdown(SocketShutdown.Both);
                socket.Close();
                _connected = false;
                socket = null;
                if (OnConnectOrDisconnect != null)
                {
                    Thread tmpThread = new Thread(ConnectOrDisconnect);
                    tmpThread.Start();
                }
            }
        }

        public void Dispose()
        {
            SystemEvents.PowerModeChanged -= OnPowerModeChange;
            Disconnect();
        }

        /// <summary>
        /// Arms one read into rxBuf; OnRxData re-arms it only after a non-empty read, so one read
        /// is outstanding at a time.
        /// </summary>
        private void SetupRecieveCallback(Socket sock)
        {
            sock.BeginReceive(rxBuf, 0, rxBuf.Length, SocketFlags.None, OnRxData, sock);
        }

        /// <summary>
        /// Ends one read: a positive length delivers the data and re-arms, while zero (a peer
        /// close) or a reset disconnects and raises OnErrorDisconnect. The outer catch keeps any
        /// handler or socket error from escaping the I/O thread.
        /// </summary>
        public void OnRxData(IAsyncResult ar)
        {
            try
            {
                Socket sock = (Socket)ar.AsyncState;
                int len;
                try
                {
                    len = sock.EndReceive(ar);
                }
                catch (ObjectDisposedException)
                {
                    // Disconnect closed the socket while the read was pending; returning here
                    // raises no events.
                    return;
                }
                catch (SocketException ex) when (ex.SocketErrorCode == SocketError.ConnectionReset)
                {
                    len = 0;   // the peer reset the connection: it ends as a close does
                }
                if (len > 0)
                {
                    // Encoding.ASCII turns bytes above 127 into '?'; the binary event keeps the
                    // exact bytes.
                    string rxString = Encoding.ASCII.GetString(rxBuf, 0, len);
                    if (OnDataReceived != null)
                    {
                        // ReceivedData is rxBuf itself, valid only for its first Length bytes and
                        // only until this handler returns and the next read starts.
                        this.OnDataReceived(this, new OnDataReceivedEventArgs()
                        {
                            ReceivedData = rxBuf,
                            ReceivedDataASCII = rxString,
                            Length = len,
                        }
                        );
                    }
                    if (DataReceived != null)
                    {
                        new Thread(SendInterruptData).Start(rxString);
                    }
                    if (DataReceivedBinary != null)
                    {
                        // Copied because the next read refills rxBuf while the new thread may
                        // still be using the bytes; e.g. len 10 gives a 10-byte array.
                        byte[] rxData = new byte[len];
                        Array.Copy(rxBuf, rxData, len);
                        new Thread(SendInterruptDataBinary).Start(rxData);
                    }
                    SetupRecieveCallback(sock);
                }
                else if (len <= 0)
                {
                    Disconnect();
                    if (OnErrorDisconnect != null)
                    {
                        Thread tmpThread = new Thread(ErrorDisconnect);
                        tmpThread.Start();
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Raises the receive events with caller-given text as if it came from the host; the byte
        /// payloads are rxBuf as it stands, and Length counts the characters of data.
        /// </summary>
        public void Echo(string data)
        {
            if (OnDataReceived != null)
            {
                this.OnDataReceived(this, new OnDataReceivedEventArgs()
                {
                    ReceivedData = rxBuf,
                    ReceivedDataASCII = data,
                    Length = data.Length,
                });
            }
            if (DataReceived != null)
            {
                new Thread(SendInterruptData).Start(data);
            }
            if (DataReceivedBinary != null)
            {
                new Thread(SendInterruptDataBinary).Start(rxBuf);
            }
        }

        public class OnDataReceivedEventArgs : EventArgs
        {

            public string ReceivedDataASCII { get; set; }

            public byte[] ReceivedData { get; set; }

            public int Length { get; set; }
        }

        /// <summary>
        /// Encodes as ASCII and sends only while connected, otherwise returns silently; failures go
        /// out on a new thread through OnSendError instead of being thrown.
        /// </summary>
        public void Send(string data)
        {
            if (_connected)
            {
                byte[] Data = Encoding.ASCII.GetBytes(data.ToCharArray());
                try
                {
                    socket.Send(Data, Data.Length, SocketFlags.None);
                }
                catch (Exception ex)
                {
                    if (OnSendError != null)
                    {
                        new Thread(SendError).Start("Send(string) error: " + ex.Message);
                    }
                }
            }
        }

        /// <summary>
        /// Same rules as Send, with the bytes sent as given.
        /// </summary>
        public void SendBinary(byte[] Data)
        {
            if (_connected)
            {
                try
                {
                    socket.Send(Data, Data.Length, SocketFlags.None);
                }
                catch (Exception ex)
                {
                    if (OnSendError != null)
                    {
                        new Thread(SendError).Start("SendBinary(byte[]) error: " + ex.Message);
                    }
                }
            }
        }

        /// <summary>
        /// Suspend drops the connection; Resume only tells subscribers, leaving any reconnect to
        /// them.
        /// </summary>
        private void OnPowerModeChange(object s, PowerModeChangedEventArgs e)
        {
            if (e.Mode == PowerModes.Suspend)
            {
                Disconnect();
                return;
            }
            if (e.Mode == PowerModes.Resume && OnPowerModeResume != null)
            {
                Thread tmpThread = new Thread(PowerModeResume);
                tmpThread.Start();
            }
        }

        /// <summary>
        /// Thread entry point for the raisers: it casts the thread's start object back and forwards
        /// it to the event, as the methods below do for theirs.
        /// </summary>
        private void SendInterruptData(object messageObj)
        {
            DataReceived((string)messageObj);
        }

        private void SendInterruptDataBinary(object messageObj)
        {
            DataReceivedBinary((byte[])messageObj);
        }

        private void ConnectOrDisconnect()
        {
            OnConnectOrDisconnect();
        }

        private void ErrorDisconnect()
        {
            OnErrorDisconnect();
        }

        private void PowerModeResume()
        {
            OnPowerModeResume();
        }

        private void SendError(object MessageObj)
        {
            OnSendError((string)MessageObj);
        }
    }
}
