/*
 * Keeps a process-wide registry of open serial ports so several Pool instances can share one
 * port's library. Each Pool instance stands for one user. Setup checks the request against other
 * users of the same port, then reuses the pooled library or opens a new one, and records the user
 * under a fresh GUID. The static _ports and _portusers dictionaries are shared by every instance,
 * and instanceCount in each PortInfoPool counts the users still holding that port. Dispose
 * reverses Setup, and the last user out disposes the port's library; GetPortInfoList and
 * GetPortList enumerate COM devices and probe them through the WSC32.DLL bindings.
 */
using LANNONOR.ComPort;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Runtime.InteropServices;
using wsc.h;
using wsc;
using System.IO.Ports;

namespace LANNONOR.ComPort
{
    /// <summary>
    /// One entry per open port in the pool. Baudrate and Stopbits record what the shared port is
    /// set to, with zero or less meaning not yet fixed, so the first user who gives a positive
    /// value sets it.
    /// </summary>
    public class PortInfoPool
    {
        public int Baudrate = -1;  // -1 Unset; 0 Disconnected; >0 Open with baud rate
        public double Stopbits = -1;
        public ILibrary ComPortLibrary;
        /// <summary>
        /// Starts at 1 for the user whose Setup created the entry.
        /// </summary>
        public int instanceCount = 1;
    }

    /// <summary>
    /// One registration made by Setup, holding what that user asked for; later Setup calls run
    /// their clash checks against these.
    /// </summary>
    public class PortUser
    {
        public Guid GUID;
        public string portname;
        public string description;
        /// <summary>
        /// A value of 0 means this user does not use Tx/Rx and never clashes on that line; -1 or a
        /// positive rate counts as using it.
        /// </summary>
        public int Baudrate = -1;
        public double Stopbits = -1;
        public bool UsingDTR;
        public bool UsingRTS;
        public bool Exclusive;
    }

    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("F88D72F0-8BC2-48A6-A06F-D3F3D1D91C6A")]
    public class Pool : IDisposable
    {
        private const int WscKeyCode = 0; // Placeholder: key code for WSC32.DLL

        /// <summary>
        /// _guid is renewed at the start of every Setup call, while _portName is set only when
        /// Setup succeeds; Dispose relies on both.
        /// </summary>
        private Guid _guid = Guid.Empty;
        private string _portName = "";
        private static Dictionary<string, PortInfoPool> _ports = new Dictionary<string, PortInfoPool>();
        private static Dictionary<Guid, PortUser> _portusers = new Dictionary<Guid, PortUser>();
        /// <summary>
        /// Filled only by LoadPortInfo and null until then.
        /// </summary>
        private static PortStatusClass[] _portinfo = null;

        /// <summary>
        /// Returns the shared static dictionary itself, so changes made through it affect every
        /// instance.
        /// </summary>
        public Dictionary<string, PortInfoPool> Ports { get { return _ports; } }
        public PortStatusClass[] PortInfo { get { return _portinfo; } }

        public void LoadPortInfo()
        {
            PortInfo pi = new PortInfo();
            _portinfo = pi.GetPortInfoPool();
        }

        [ComVisible(false)]
        public Dictionary<Guid, PortUser> Portusers { get { return _portusers; } }
        public Guid GUID { get { return _guid; } }
        public string PortName { get { return _portName; } }
        public ILibrary Library { get { return _Library; } }
        /// <summary>
        /// Throws KeyNotFoundException before a successful Setup or after the port has left the
        /// pool, because _portName is then not a key.
        /// </summary>
        public int InstanceCount { get { return _ports[_portName].instanceCount; } }

        public bool OK { get => _OK; }
        public string ErrorMsg { get => _errorMsg; }
        private ILibrary _Library = null;
        private bool _OK;
        private string _errorMsg;

        /// <summary>
        /// On a clash or an open failure, returns false with ErrorMsg set and registers nothing. On
        /// success, Library points at the shared library and OK is true. A Baud or Stopbits of zero
        /// or less leaves that setting to whichever user fixes it.
        /// </summary>
        public bool Setup(string portname, int Baud, double Stopbits, string Description, bool usingDTR, bool usingRTS, bool Exclusive, bool UseOverlappedIO = false)
        {
            // Cleared first so a failed call leaves Library null and OK false, even if this
            // instance succeeded before.
            _Library = null;
            _guid = Guid.NewGuid();
            _errorMsg = "";
            _OK = false;
            if (_ports.ContainsKey(portname))  // Port is currently open with settings above. Check we are OK to proceed.
            {
                // An exclusive request clashes with any current user of the port that shares a
                // line with it: both with a Baud other than 0, both using DTR, or both using RTS.
                if (Exclusive)   // Port is open but we need exclusive member.
                {
                    // Check against all users of the port and see if settings clash
                    foreach (KeyValuePair<Guid, PortUser> user in _portusers)
                    {
                        if (user.Value.portname == portname)
                        {
                            // Check for Baud rate being used
                            if (user.Value.Baudrate != 0 && Baud != 0)
                            {
                                _errorMsg = string.Format("{0} {1}: Tx/Rx is already in use. Cannot use exclusively.", portname, user.Value.description);
                                return false;
                            }
                            // Check Usings
                            if (user.Value.UsingDTR & usingDTR)
                            {
                                _errorMsg = string.Format("{0} {1}: DTR is already in use. Cannot use exclusively.", portname, user.Value.description);
                                return false;
                            }
                            if (user.Value.UsingRTS && usingRTS)
                            {
                                _errorMsg = string.Format("{0} {1}: RTS is already in use. Cannot use exclusively.", portname, user.Value.description);
                                return false;
                            }
                        }
                    }
                }
                else
                {
                    // A shared request is checked only against exclusive users, with the same
                    // three tests, so shared users never block each other here.
                    foreach (KeyValuePair<Guid, PortUser> user in _portusers)
                    {
                        if ((user.Value.portname == portname) && (user.Value.Exclusive))
                        {
                            // Check for Baud rate being used
                            if (user.Value.Baudrate != 0 && Baud != 0)
                            {
                                _errorMsg = string.Format("{0} {1}: Tx/Rx is already used in exclusive mode. Cannot Share", portname, user.Value.description);
                                return false;
                            }
                            // Check Usings
                            if (user.Value.UsingDTR && usingDTR)
                            {
                                _errorMsg = string.Format("{0} {1}: DTR is already used in exclusive mode. Cannot share.", portname, user.Value.description);
                                return false;
                            }
                            if (user.Value.UsingRTS && usingRTS)
                            {
                                _errorMsg = string.Format("{0} {1}: RTS is already used in exclusive mode. Cannot share.", portname, user.Value.description);
                                return false;
                            }
                        }
                    }
                }

                // We have got here now means the new settings do not clash with settings for other users of the port,
                // so what needs changing - baud/stop/...
                PortInfoPool p = _ports[portname];
                // Settings merge with the pooled ones: a positive Baud is adopted if the port has
                // none yet and must otherwise match. With the port at 9600, a request for 9600 or
                // 0 passes and one for 19200 fails.
                if (Baud > 0)
                {
                    if (p.Baudrate <= 0)
                    {
                        p.Baudrate = Baud;
                        p.ComPortLibrary.Port.BaudRate = Baud;
                    }
                    else if (p.Baudrate != Baud)
                    {
                        _errorMsg = string.Format("Error setting baud rate of {0} for {1}. Port already open with baud rate of {2}.", Baud, portname, p.Baudrate);
                        return false;
                    }
                }
                // Stop bits follow the same rule and are compared as doubles, so 1.5 matches only
                // 1.5. A baud rate adopted just above stays on the shared port even if this check
                // then fails.
                if (Stopbits > 0)
                {
                    if (p.Stopbits <= 0)
                    {
                        p.Stopbits = Stopbits;
                        p.ComPortLibrary.Port.StopBits = Stopbits;
                    }
                    else if (p.Stopbits != Stopbits)
                    {
                        _errorMsg = string.Format("Error setting stop bits of {0} for {1}. Port already open with stop bits of {2}.", Stopbits, portname, p.Stopbits);
                        return false;
                    }
                }
                // Counted only after every check passes, so failed calls never change
                // instanceCount.
                p.instanceCount++;
            }
            else
            {
                //                Port is not yet open, using these as the settings
                PortInfoPool p = new PortInfoPool();
                // UseOverlappedIO matters only for the call that first opens the port; later users
                // share whichever library was created then.
                p.ComPortLibrary = UseOverlappedIO ? new WSCLibraryOverlap() : new WSCLibraryNoOverlap();
                p.ComPortLibrary.Port.PortName = portname;
                // If Open throws, the new entry is never added, so _ports holds only ports that
                // opened.
                try
                {
                    p.ComPortLibrary.Port.Open();
                }
                catch (Exception ex)
                {
                    _errorMsg = "Error opening " + portname + ": " + ex.Message;
                    return false;
                }
                if (Baud > 0)
                {
                    p.Baudrate = Baud;
                    p.ComPortLibrary.Port.BaudRate = Baud;
                }
                if (Stopbits > 0)
                {
                    p.Stopbits = Stopbits;
                    p.ComPortLibrary.Port.StopBits = Stopbits;
                }
                _ports.Add(portname, p);
            }

            // Both branches reach this point with the port present in _ports.
            _Library = _ports[portname].ComPortLibrary;
            _portName = portname;
            PortUser thisUser = new PortUser();
            thisUser.GUID = GUID;
            thisUser.description = Description;
            thisUser.Baudrate = Baud;
            thisUser.Stopbits = Stopbits;
            thisUser.portname = portname;
            thisUser.UsingDTR = usingDTR;
            thisUser.UsingRTS = usingRTS;
            thisUser.Exclusive = Exclusive;
            // The user is recorded under the GUID made at the start of this call.
            _portusers.Add(GUID, thisUser);
            _OK = true;
            return true;
        }

        /// <summary>
        /// Throws when the WSC32.DLL key call returns a negative status. It queries WMI for working
        /// Plug and Play devices whose caption contains "(COM", builds a PortStatus for each, and
        /// marks a device available only when the reset on its port succeeds.
        /// </summary>
        public PortStatus[] GetPortInfoList()
        {
//if the library hasnt been initialized then error and exit
            int status = wwsc_h.SioKeyCode(WscKeyCode);
            if (status < 0)
                throw new Exception(string.Format("Cannot attach WSC32.DLL. Error code {0}", status));

            List<PortStatus> ports = new List<PortStatus>();
            using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_PnPEntity where caption like '%(COM%' and status='OK'"))
            {
                foreach (ManagementObject queryObj in searcher.Get())
                {
                    PortStatus portinfo = new PortStatus() { DeviceManagerName = queryObj.Properties["Name"].Value.ToString(), Manufacturer = queryObj.Properties["Manufacturer"].Value?.ToString(), DeviceID = queryObj.Properties["DeviceID"].Value.ToString() };
                    bool available = false;
                    // Devices whose name yields no numeric port number are not probed and are
                    // listed as unavailable.
                    if (portinfo.PortNumber.HasValue)
                    {
                        // The port number is passed minus one, so COM3 is passed as 2.
                        status = wwsc_h.SioReset(portinfo.PortNumber.Value-1, 1280, 1280);   // receive and transmit queues of 1280 bytes each
                        if (status >= 0) 
                        {
                            // SioDone runs only after a successful reset, pairing each reset with
                            // a release; a negative status leaves the port unavailable.
                            wwsc_h.SioDone(portinfo.PortNumber.Value-1);
                            available = true;
                        }
                    }
                    portinfo.PortAvailable = available;
                    ports.Add(portinfo);
                }
                return ports.ToArray();
            }
        }

        /// <summary>
        /// Both forms call GetPortInfoList, so each call probes every port and can throw the same
        /// exception.
        /// </summary>
        public string[] GetPortList(bool IncludeUnavailable = false)
        {
            if (IncludeUnavailable)
                return GetPortInfoList().Select(x => x.PortName).ToArray();
            else
                return GetPortInfoList().Where(x => x.PortAvailable == true).Select(x => x.PortName).ToArray();
        }

        /// <summary>
        /// The last user to leave removes the port from the pool and disposes its library. Dispose
        /// does nothing on an instance whose Setup never succeeded or that is already disposed.
        /// </summary>
        public void Dispose()
        {
            if (_portusers.ContainsKey(_guid) && !string.IsNullOrEmpty(_portName))
            {
                _ports[_portName].instanceCount--;
                if (_ports[_portName].instanceCount == 0)  //port is no longer used so close
                {
                    // The entry is removed under the library's own port name, which Setup set to
                    // the same string as the key.
                    _ports.Remove(_Library.Port.PortName);
                    _Library.Dispose();
                }
                _portusers.Remove(GUID);   // Remove this portuser
            }
        }
    }
}
