/*
 * Exercises the shared serial port pool and the per-port library it hands out. One command
 * registers several users of ports, can dispose chosen ones midway, reads the port-user list form,
 * and then disposes every user still listed. Another command opens one port and runs a sequence of
 * reads, writes, line changes and event waits on its Library before disposing it. The small
 * helpers turn escaped text and hex strings into what the port calls take, and turn the results
 * back into printable text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using LANNONOR.ComPort;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// comportpool SPEC|-N ...: SPEC is PORT,BAUD,STOPBITS,DESCRIPTION[,FLAGS] (FLAGS: d DTR,
        /// r RTS, x exclusive, o overlapped I/O), one Pool.Setup each; -N disposes the Nth user.
        /// Then lists the port users (PortUsersDisplayForm) and disposes the rest.
        /// </summary>
        static void Cmd_comportpool(string[] a)
        {
            var users = new List<Pool>();
            foreach (string spec in a)
            {
                if (spec.StartsWith("-"))
                {
                    // -N is 1-based in creation order, e.g. -2 disposes the second Pool added; a
                    // number beyond those created throws.
                    PoolDispose(users[int.Parse(spec.Substring(1)) - 1], int.Parse(spec.Substring(1)));
                    continue;
                }
                string[] f = spec.Split(',');
                string flags = f.Length > 4 ? f[4] : "";
                var pool = new Pool();
                // The pool is kept even when Setup fails, so -N numbering counts every SPEC.
                users.Add(pool);
                // Stop bits are parsed with the invariant culture, so 1.5 reads the same under any
                // locale; flag letters may come in any order, e.g. "rx" asks for RTS and exclusive
                // use.
                bool ok = pool.Setup(f[0], int.Parse(f[1]), double.Parse(f[2], CultureInfo.InvariantCulture), f[3],
                    flags.Contains("d"), flags.Contains("r"), flags.Contains("x"), flags.Contains("o"));
                // Library and its port are read only when Setup succeeded.
                Console.WriteLine("user {0} Setup({1}) -> {2} OK={3}{4}", users.Count, spec, ok, pool.OK,
                    ok ? string.Format(" users of {0}={1} {2} open={3}", pool.PortName, pool.InstanceCount, pool.Library.GetType().Name, pool.Library.Port.IsOpen)
                       : " ErrorMsg=" + pool.ErrorMsg);
            }
            var form = new PortUsersDisplayForm();
            form.Show();
            // Lets the shown form process its pending messages before its rows are read.
            Application.DoEvents();
            Console.WriteLine("PortUsersDisplayForm \"{0}\":", form.Text);
            // Reads the form's first ListView and joins each row's subitem texts with |.
            foreach (ListViewItem row in form.Controls.OfType<ListView>().First().Items)
                Console.WriteLine("  " + string.Join(" | ", row.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text)));
            form.Close();
            for (int n = 0; n < users.Count; n++)
                if (users[n].OK && users[n].Portusers.ContainsKey(users[n].GUID)) PoolDispose(users[n], n + 1);
        }

        static void PoolDispose(Pool pool, int n)
        {
            pool.Dispose();
            // Reports whether the port name is still in the shared Ports table and whether the
            // port is open; a null Library counts as closed.
            Console.WriteLine("user {0} Dispose: {1} in pool={2} open={3}", n, pool.PortName, pool.Ports.ContainsKey(pool.PortName),
                pool.Library != null && pool.Library.Port.IsOpen);
        }

        /// <summary>
        /// comport PORT BAUD [o] OP...: opens PORT through Pool.Setup (o: overlapped I/O) and runs
        /// each OP on its Library: write:TEXT writebin:HEX writebyte:N read:N readbin:N readwait:N
        /// readwaitbin:N readto:TEXT readtobin:HEX timeout:MS dtr:0|1 rts:0|1 discard
        /// events:TERMINATOR:THRESHOLD:SECONDS eventsbin:HEXTERMINATOR:THRESHOLD:SECONDS
        /// (\r \n \t and \xHH are unescaped in TEXT and TERMINATOR).
        /// </summary>
        static void Cmd_comport(string[] a)
        {
            // The o flag is recognised only as the third argument, and it moves the first
            // operation from a[2] to a[3].
            bool overlapped = a.Length > 2 && a[2] == "o";
            var pool = new Pool();
            // One stop bit, DTR and RTS on, not exclusive, overlapped I/O as chosen.
            if (!pool.Setup(a[0], int.Parse(a[1]), 1, "Example comport", true, true, false, overlapped))
            {
                Console.WriteLine("Setup -> False ErrorMsg=" + pool.ErrorMsg);
                return;
            }
            ILibrary lib = pool.Library;
            Console.WriteLine("Setup -> True {0} {1} baud {2} timeout {3}", lib.GetType().Name, lib.Port.PortName, lib.Port.BaudRate, lib.Port.ReadTimeout);
            lib.DataReceived += s => Console.WriteLine("  DataReceived \"{0}\"", Escape(s));
            lib.DataReceivedBinary += b => Console.WriteLine("  DataReceivedBinary {0}", Hex(b));
            foreach (string op in a.Skip(overlapped ? 3 : 2))
            {
                // Splits at the first colon only, so the value may hold colons, e.g. write:a:b
                // writes "a:b".
                string[] p = op.Split(new[] { ':' }, 2);
                string v = p.Length > 1 ? p[1] : "";
                string result;
                switch (p[0])
                {
                    case "write": lib.Write(Unescape(v)); result = ""; break;
                    case "writebin": lib.WriteBinary(FromHex(v)); result = ""; break;
                    case "writebyte": lib.WriteByte(byte.Parse(v)); result = ""; break;
                    case "read": result = Quote(lib.Read(int.Parse(v))); break;
                    case "readbin": result = Hex(lib.ReadBinary(int.Parse(v))); break;
                    case "readwait": result = Quote(lib.ReadWait(int.Parse(v))); break;
                    case "readwaitbin": result = Hex(lib.ReadWaitBinary(int.Parse(v))); break;
                    case "readto": result = Quote(lib.ReadTo(Unescape(v))); break;
                    // Only the first byte of the hex string is used as the terminator.
                    case "readtobin": result = Hex(lib.ReadToBinary(FromHex(v)[0])); break;
                    case "timeout": lib.Port.ReadTimeout = int.Parse(v); result = ""; break;
                    case "dtr": lib.Port.DtrEnable = v == "1"; result = ""; break;
                    case "rts": lib.Port.RtsEnable = v == "1"; result = ""; break;
                    case "discard": lib.DiscardInbuffer(); lib.DiscardOutBuffer(); result = ""; break;
                    case "events":
                    case "eventsbin":
                        // Needs three colon-separated parts, terminator, threshold and seconds,
                        // e.g. events:\n:1:2 sets a newline terminator and threshold 1, then waits
                        // two seconds.
                        string[] e = v.Split(':');
                        lib.DataReceivedEventBinary = p[0] == "eventsbin";
                        // An empty hex terminator becomes byte 0, so the empty array is never
                        // indexed.
                        if (lib.DataReceivedEventBinary) lib.DataReceivedEventBinaryPacketTerminator = e[0] == "" ? (byte)0 : FromHex(e[0])[0];
                        else lib.DataReceivedEventPacketTerminator = Unescape(e[0]);
                        lib.RThreshold = int.Parse(e[1]);
                        // Events are printed by the handlers attached above while this thread
                        // sleeps; RThreshold is set back to 0 after the wait.
                        Thread.Sleep((int)(double.Parse(e[2], CultureInfo.InvariantCulture) * 1000));
                        lib.RThreshold = 0;
                        result = "";
                        break;
                    // Any op name outside the list throws, which ends the run.
                    default: throw new ArgumentException("unknown op " + op);
                }
                // TimedOut is printed after every op, writes included.
                Console.WriteLine("{0} -> {1} TimedOut={2}", op, result, lib.TimedOut);
            }
            pool.Dispose();
            Console.WriteLine("Dispose: open={0}", lib.Port.IsOpen);
        }

        /// <summary>portinfo [PORTNAME...]: PortInfo's port names, each port's test result, and TestPort of the names given.</summary>
        static void Cmd_portinfo(string[] a)
        {
            var pi = new PortInfo();
            Console.WriteLine("GetPortNames: " + string.Join(" ", pi.GetPortNames()));
            foreach (PortStatusClass s in pi.GetPortInfo())
                Console.WriteLine("GetPortInfo: {0} available={1} \"{2}\"", s.name, s.available, s.ErrorStatus);
            foreach (PortStatusClass s in pi.GetPortInfoPool())
                Console.WriteLine("GetPortInfoPool: {0} available={1} \"{2}\"", s.name, s.available, s.ErrorStatus);
            foreach (string name in a)
                Console.WriteLine("TestPort({0}): \"{1}\"", name, pi.TestPort(name));
        }

        static string Unescape(string s)
        {
            return System.Text.RegularExpressions.Regex.Unescape(s);
        }

        static string Escape(string s)
        {
            // Only CR and LF are made visible; other control characters print unchanged.
            return s.Replace("\r", "\\r").Replace("\n", "\\n");
        }

        static string Quote(string s)
        {
            return "\"" + Escape(s) + "\"";
        }

        static string Hex(byte[] b)
        {
            // e.g. bytes 0x0D 0x0A print as [0D 0A].
            return "[" + BitConverter.ToString(b).Replace("-", " ") + "]";
        }

        static byte[] FromHex(string s)
        {
            // Reads two hex digits per byte, e.g. "0d0a" gives 0x0D 0x0A; an odd trailing digit is
            // dropped.
            return Enumerable.Range(0, s.Length / 2).Select(i => Convert.ToByte(s.Substring(i * 2, 2), 16)).ToArray();
        }
    }
}
