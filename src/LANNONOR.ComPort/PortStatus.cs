/*
 * Holds one device found by Pool.GetPortInfoList and derives its COM name and number from
 * DeviceManagerName on first read, caching both.
 */
using System;
using System.Management;
using System.IO.Ports;

namespace LANNONOR.ComPort
{
    public class PortStatus
    {
        public string DeviceManagerName { get; internal set; }
        public PortStatus() {
 
        }
        public string Manufacturer { get; internal set; }
        public string DeviceID { get; internal set; }

        private string _portName;
        private int? _portNumber;
        public string PortName { get
            {
                if (_portName == null)
                {
                    var bracketIndex = DeviceManagerName.IndexOf("(COM");
                    // Takes the text between "(" and the final character. For "USB Serial Port
                    // (COM4)" the index is 16, so Substring(17, 4) gives "COM4"; the name must
                    // contain "(COM".
                    _portName = DeviceManagerName.Substring(bracketIndex + 1, DeviceManagerName.Length - bracketIndex - 2);
                }
                return _portName;
            } }
        public int? PortNumber
        {
            get
            {
                int port;
                    if (!_portNumber.HasValue && int.TryParse(PortName.Substring(3), out port))
                        _portNumber = port;
                
                return _portNumber;
            }
        }

        
        public bool PortAvailable { get; internal set; }
    }
}
