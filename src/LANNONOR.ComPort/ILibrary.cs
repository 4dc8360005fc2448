/*
 * Declares the contract for a serial-port wrapper. It covers raw and text reads and writes, buffer
 * discards, a timeout flag and threshold-driven events that deliver text or byte packets split on
 * a terminator.
 */
using System;
using System.Runtime.InteropServices;

namespace LANNONOR.ComPort
{
    public interface ILibrary : IDisposable
    {
        /// <summary>
        /// In Library, each read method clears this flag first and sets it when the port's read
        /// throws TimeoutException.
        /// </summary>
        bool TimedOut { get; }
        /// <summary>
        /// In Library, a value above zero turns the received-data events on, and zero or less turns
        /// them off.
        /// </summary>
        int RThreshold { get; set; }

        string DataReceivedEventPacketTerminator { get; set; }
        byte DataReceivedEventBinaryPacketTerminator { get; set; }
        bool DataReceivedEventBinary { get; set; }
        IPort Port { get; }
        bool Log { get; set; }
        void LogParameters();
        void LogComment(string Comment);

        void DiscardInbuffer();
        void DiscardOutBuffer();
        byte[] ReadBinary(int cnt);
        string Read(int cnt);
        void Write(string s);
        void WriteByte(byte aChar);
        void WriteBinary(byte[] b);
        string ReadWait(int cnt);

        byte[] ReadWaitBinary(int cnt);

        string ReadTo(string To);

        byte[] ReadToBinary(byte To);
        PortStatus PortStatus { get; }
        [method: ComVisible(false)]
        event Library.delDataReceived DataReceived;

        [method: ComVisible(false)]
        event Library.delDataReceivedBinary DataReceivedBinary;
        bool ShowAsciiOfBinaryInLog { get; set; }
    }
}
