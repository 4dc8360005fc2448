/*
 * Stores port settings in fields and pushes each one to the WSC32 library through wwsc_h calls.
 * Once the port is open, each setting goes to the library as it is set. Open resets the hardware
 * port and then replays every stored setting through the same setters. Every library status passes
 * through Check, so a negative status becomes an exception naming the call.
 */
using System;
using wsc.h;

namespace LANNONOR.ComPort
{
    /// <summary>
    /// A port of the WSC32 library. PortName is "COMn"; the library numbers its ports from 0, so
    /// COMn is hardware port n-1; Linux's "/dev/ttySn" (COMn+1) is hardware port n. Settings made
    /// while closed are applied by Open.
    /// </summary>
    public class WSCPort : IPort
    {
        private int _baudRate = 9600;
        private double _stopBits = 1;
        private bool _dtrEnable;
        private bool _rtsEnable;

        public string PortName { get; set; }
        /// <summary>
        /// Only the "/dev/ttyS" and "COM" prefixes are handled, and the digits after them must
        /// parse. For example, "COM3" gives 2 and "/dev/ttyS2" gives 2. Any other name makes
        /// int.Parse throw.
        /// </summary>
        public int HardwarePortNumber { get { return PortName.StartsWith("/dev/ttyS") ? int.Parse(PortName.Substring(9)) : int.Parse(PortName.Substring(3)) - 1; } }
        public bool IsOpen { get; private set; }
        public int ReadTimeout { get; set; } = 1000;
        public bool OverlappedIO { get; set; }

        public int BaudRate
        {
            get { return _baudRate; }
            set
            {
                // The library is called before the field is assigned, so if Check throws, the
                // stored value keeps the last setting that was accepted.
                if (IsOpen) Check(wwsc_h.SioBaud(HardwarePortNumber, value), "SioBaud");
                _baudRate = value;
            }
        }

        public double StopBits
        {
            get { return _stopBits; }
            set
            {
                // StopBits is checked even while the port is closed, and only 1, 1.5 and 2 are
                // accepted. Every SioParms call also fixes no parity and 8-bit words.
                int code = value == 1 ? wwsc_h.WSC_OneStopBit : value == 1.5 ? wwsc_h.WSC_One5StopBits : value == 2 ? wwsc_h.WSC_TwoStopBits : -1;
                if (code < 0) throw new Exception("Invalid StopBits setting: " + value.ToString());
                if (IsOpen) Check(wwsc_h.SioParms(HardwarePortNumber, wwsc_h.WSC_NoParity, code, wwsc_h.WSC_WordLength8), "SioParms");
                _stopBits = value;
            }
        }

        public bool DtrEnable
        {
            get { return _dtrEnable; }
            set
            {
                if (IsOpen) Check(wwsc_h.SioDTR(HardwarePortNumber, value ? 'S' : 'C'), "SioDTR");
                _dtrEnable = value;
            }
        }

        public bool RtsEnable
        {
            get { return _rtsEnable; }
            set
            {
                if (IsOpen) Check(wwsc_h.SioRTS(HardwarePortNumber, value ? 'S' : 'C'), "SioRTS");
                _rtsEnable = value;
            }
        }

        public void Open()
        {
            Check(wwsc_h.SioReset(HardwarePortNumber, 1280, 1280), "SioReset");
            // IsOpen is set before the settings are replayed so that each setter sends its stored
            // value to the library rather than only storing it.
            IsOpen = true;
            try
            {
                BaudRate = _baudRate;
                StopBits = _stopBits;
                DtrEnable = _dtrEnable;
                RtsEnable = _rtsEnable;
            }
            catch
            {
                // If any replayed setting fails, the port is released with SioDone before the
                // exception continues to the caller.
                Close();
                throw;
            }
        }

        public void Close()
        {
            // Close does nothing on a closed port, so Dispose after Close makes no second SioDone
            // call, and the status that SioDone returns is not checked.
            if (IsOpen)
            {
                wwsc_h.SioDone(HardwarePortNumber);
                IsOpen = false;
            }
        }

        public void Dispose()
        {
            Close();
        }

        private static void Check(int status, string function)
        {
            if (status < 0)
            {
                throw new Exception(function + " " + wwsc_h.ErrorText(status));
            }
        }
    }
}
