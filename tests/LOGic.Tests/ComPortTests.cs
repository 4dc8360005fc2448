/*
 * Tests the serial port pool and library against pseudo-terminals made by socat, which the tests
 * reach by COM number through WSC_COM<n> environment variables. Pool tests check that several
 * users share one open port, that clashes over DTR, RTS, Tx/Rx, baud or stop bits are refused, and
 * that the port closes with its last user. Library tests write to the pty and read back through
 * each string and binary read form, timed out or not, and through the DataReceived events split on
 * a terminator.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using LANNONOR.ComPort;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>
    /// A pty made by socat, mapped to COM number com for the WSC stand-in (WSC_COM<n>); the
    /// test drives its other end through socat's stdin and stdout.
    /// </summary>
    sealed class Pty : IDisposable
    {
        /// <summary>
        /// Code page 28591 maps each byte 0 to 255 to the char of the same value, so binary bytes
        /// pass through strings unchanged.
        /// </summary>
        static readonly Encoding Latin1 = Encoding.GetEncoding(28591);
        readonly Process socat;
        readonly string dir = Path.Combine(Path.GetTempPath(), "pty" + Guid.NewGuid().ToString("N"));

        public Pty(int com)
        {
            Directory.CreateDirectory(dir);
            string device = Path.Combine(dir, "dev");
            // raw and echo=0 keep the pty from changing or echoing bytes, and STDIO joins its
            // other end to socat's redirected stdin and stdout.
            socat = Process.Start(new ProcessStartInfo("socat", "pty,raw,echo=0,link=" + device + " STDIO")
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            // socat creates the link shortly after it starts, so this waits up to 100 × 50 ms = 5
            // s for it.
            for (int n = 0; n < 100 && !File.Exists(device); n++) Thread.Sleep(50);
            // Setting the variable only after the wait means a test never opens a port whose link
            // is not there yet.
            Environment.SetEnvironmentVariable("WSC_COM" + com, device);
        }

        public void Send(string s)
        {
            byte[] b = Latin1.GetBytes(s);
            socat.StandardInput.BaseStream.Write(b, 0, b.Length);
            socat.StandardInput.BaseStream.Flush();
        }

        public string Receive(int count)
        {
            byte[] b = new byte[count];
            // A single Read can return fewer bytes than asked, so this loops until count bytes
            // have come.
            for (int got = 0; got < count;) got += socat.StandardOutput.BaseStream.Read(b, got, count - got);
            return Latin1.GetString(b);
        }

        public void Dispose()
        {
            // socat is stopped and waited for before its link's folder is deleted.
            socat.Kill();
            socat.WaitForExit();
            Directory.Delete(dir, true);
        }
    }

    public class ComPortTests
    {
        static Pool Setup(string port, int baud, double stop, bool dtr, bool rts, bool exclusive)
        {
            var p = new Pool();
            // Arguments are port, baud, stop bits, user name, DTR, RTS and exclusive; a baud of 0
            // means the user does not claim Tx/Rx.
            p.Setup(port, baud, stop, "user", dtr, rts, exclusive);
            return p;
        }

        [Fact]
        public void PoolSharesOnePortAndRefusesClashes()
        {
            using (new Pty(21))
            {
                // The keyer holds DTR exclusively and sets 9600 baud with one stop bit; the PTT
                // user takes RTS without exclusivity on the same port.
                Pool keyer = Setup("COM21", 9600, 1, true, false, true);
                Pool ptt = Setup("COM21", 0, 0, false, true, false);
                Assert.True(keyer.OK && ptt.OK);
                Assert.Same(keyer.Library, ptt.Library);
                Assert.Equal(2, ptt.InstanceCount);

                Assert.Contains("DTR is already used in exclusive mode", Setup("COM21", 0, 0, true, false, false).ErrorMsg);
                Assert.Contains("Tx/Rx is already used in exclusive mode", Setup("COM21", 9600, 0, false, false, false).ErrorMsg);
                Assert.Contains("RTS is already in use. Cannot use exclusively", Setup("COM21", 0, 0, false, true, true).ErrorMsg);
                // Refused setups do not add users: the count is still 2.
                Assert.Equal(2, ptt.InstanceCount);

                keyer.Dispose();
                // A second Dispose is expected to do nothing.
                keyer.Dispose();
                // With the keyer gone, the PTT user still holds the port at 9600 baud and one stop
                // bit, so other settings are refused while the same ones are accepted.
                Assert.Contains("Port already open with baud rate of 9600", Setup("COM21", 4800, 0, false, false, false).ErrorMsg);
                Assert.Contains("Port already open with stop bits of 1", Setup("COM21", 0, 2, false, false, false).ErrorMsg);
                Pool rig = Setup("COM21", 9600, 1, false, false, false);
                Assert.True(rig.OK);
                Assert.Equal(2, rig.Portusers.Values.Count(u => u.portname == "COM21"));

                ptt.Dispose();
                // The port stays open while rig still uses it.
                Assert.True(rig.Library.Port.IsOpen);
                rig.Dispose();
                // Disposing the last user closes the port and removes it from Ports.
                Assert.False(rig.Library.Port.IsOpen);
                Assert.False(rig.Ports.ContainsKey("COM21"));
                Pool linux = Setup("/dev/ttyS20", 9600, 1, false, false, false);   // Linux's name for COM21
                Assert.True(linux.OK, linux.ErrorMsg);
                linux.Dispose();
                // COM29 has no pty behind it, so opening it fails.
                Assert.StartsWith("Error opening COM29:", Setup("COM29", 9600, 1, false, false, false).ErrorMsg);
            }
        }

        [Fact]
        public void LibraryReadsEachFormAndTimesOut()
        {
            using (var pty = new Pty(22))
            {
                Pool pool = Setup("COM22", 9600, 1, false, false, false);
                ILibrary lib = pool.Library;
                // Each timed-out read below waits these 300 ms.
                lib.Port.ReadTimeout = 300;
                try
                {
                    lib.Write("hi\r");
                    lib.WriteBinary(new byte[] { 0, 0xFF });
                    Assert.Equal("hi\r\0\xFF", pty.Receive(5));

                    // Read returns at once what is there; with nothing there it gives "" and sets
                    // TimedOut.
                    Assert.Equal("", lib.Read(3));
                    Assert.True(lib.TimedOut);
                    pty.Send("HELLO");
                    // ReadWait waits for the full count; five bytes arrive within the timeout, so
                    // TimedOut is cleared.
                    Assert.Equal("HELLO", lib.ReadWait(5));
                    Assert.False(lib.TimedOut);

                    pty.Send("AB");
                    // Only two of four chars come, so the two are returned and TimedOut is set.
                    Assert.Equal("AB", lib.ReadWait(4));
                    Assert.True(lib.TimedOut);
                    Assert.Equal("", lib.ReadWait(1));
                    Assert.True(lib.TimedOut);

                    pty.Send("OK");
                    // With no terminator yet, ReadTo gives "" and leaves "OK" in the buffer, so
                    // the next ReadTo returns it without the "\r".
                    Assert.Equal("", lib.ReadTo("\r"));
                    Assert.True(lib.TimedOut);
                    pty.Send("\rX");
                    Assert.Equal("OK", lib.ReadTo("\r"));
                    Assert.False(lib.TimedOut);
                    // The short wait lets the trailing "X" reach the buffer before Read.
                    Thread.Sleep(100);
                    Assert.Equal("X", lib.Read(5));

                    pty.Send("\x01\x02\x0D\x03");
                    // The binary forms work the same way: the terminator byte is consumed but not
                    // returned, and a short or empty read sets TimedOut.
                    Assert.Equal(new byte[] { 1, 2 }, lib.ReadToBinary(0x0D));
                    Assert.Equal(new byte[] { 3 }, lib.ReadWaitBinary(2));
                    Assert.True(lib.TimedOut);
                    Assert.Empty(lib.ReadBinary(1));
                    Assert.True(lib.TimedOut);
                    Assert.Empty(lib.ReadToBinary(0x0D));
                    Assert.True(lib.TimedOut);
                }
                finally
                {
                    pool.Dispose();
                }
            }
        }

        [Fact]
        public void LibraryDisposesAPortThatIsNotOpen()
        {
            // Disposing a library that never opened a port must not throw.
            Assert.Null(Record.Exception(() => new Library().Dispose()));
        }

        [Fact]
        public void DataReceivedSplitsOnTheTerminator()
        {
            using (var pty = new Pty(23))
            {
                Pool pool = Setup("COM23", 9600, 1, false, false, false);
                ILibrary lib = pool.Library;
                var got = new List<string>();
                // Events come in on the receive thread, so both handlers lock the list.
                lib.DataReceived += s => { lock (got) got.Add(s); };
                lib.DataReceivedBinary += b => { lock (got) got.Add(BitConverter.ToString(b)); };
                try
                {
                    lib.DataReceivedEventPacketTerminator = "\r\n";
                    // An RThreshold of 1 turns the events on; 0 turns them off again.
                    lib.RThreshold = 1;
                    // The "E" left over from the first send joins the "F" of the second into one
                    // packet, "EF".
                    pty.Send("AB\r\nCD\r\nE");
                    Thread.Sleep(300);
                    pty.Send("F\r\n");
                    for (int n = 0; n < 100 && got.Count < 3; n++) Thread.Sleep(50);
                    lib.RThreshold = 0;
                    Thread.Sleep(3500);     // the receive loop checks RThreshold every 2 s

                    // In binary mode packets split on the byte 0x0D and come through
                    // DataReceivedBinary.
                    lib.DataReceivedEventBinary = true;
                    lib.DataReceivedEventBinaryPacketTerminator = 0x0D;
                    lib.RThreshold = 1;
                    pty.Send("\x01\x0D\x02");
                    Thread.Sleep(300);
                    pty.Send("\x03\x0D");
                    for (int n = 0; n < 100 && got.Count < 5; n++) Thread.Sleep(50);
                    // Events may arrive in any order, so they are compared after an ordinal sort;
                    // BitConverter joins the bytes 2 and 3 as "02-03".
                    lock (got) Assert.Equal(new[] { "01", "02-03", "AB", "CD", "EF" }, got.OrderBy(s => s, StringComparer.Ordinal));
                }
                finally
                {
                    pool.Dispose();
                }
            }
        }
    }
}
