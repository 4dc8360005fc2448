using System;

namespace LANNONOR.ComPort
{
    /// <summary>
    /// A serial port as the libraries and their users see it: IO_SerialPort over
    /// System.IO.Ports, WSCPort over the WSC32 library.
    /// </summary>
    public interface IPort : IDisposable
    {
        string PortName { get; set; }
        int BaudRate { get; set; }
        double StopBits { get; set; }
        bool DtrEnable { get; set; }
        bool RtsEnable { get; set; }
        int ReadTimeout { get; set; }
        bool IsOpen { get; }
        bool OverlappedIO { get; }
        void Open();
        void Close();
    }
}
