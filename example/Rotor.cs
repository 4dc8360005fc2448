/*
 * Drives one rotor model from start to finish. The first argument picks a RotorBase subclass and
 * Setup opens the port. Only if Setup succeeds do the aim, read-back, polling window and stop run.
 * Dispose sits in a finally, so the rotor is released even when a step throws. HeadingChanged
 * lines can appear from the moment the handler is attached, for the aim, the reads and the polling
 * window.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Threading;
using LANNONOR.LOGic.RotorIfc;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// rotor MODEL COMn DEGREES [OFFSET [SECONDS]] [long] [reverse]: creates the rotor
        /// class MODEL, Setup on COMn (9600 baud, 1 stop bit), aims it (Aim_Short, or Aim_Long),
        /// reads the heading back, polls for SECONDS (default 5) printing each HeadingChanged,
        /// then Stop, Read and Dispose.
        /// </summary>
        static void Cmd_rotor(string[] a)
        {
            RotorBase rotor;
            switch (a[0])
            {
                case "RotorEZ": rotor = new RotorEZ(); break;
                case "HyGain_DCU1": rotor = new HyGain_DCU1(); break;
                case "EasyRotor": rotor = new EasyRotor(); break;
                case "M2_2800": rotor = new M2_2800(); break;
                case "M2_2800px": rotor = new M2_2800px(); break;
                case "FT5000": rotor = new FT5000(); break;
                case "Dummy_Test": rotor = new Dummy_Test(); break;
                default: throw new ArgumentException("unknown model " + a[0]);
            }
            // The long and reverse flags are dropped before parsing so they can stand anywhere
            // after COMn; e.g. '90 long 10' gives num {90, 10}, offset 10 and the default 5
            // seconds. Any other word makes double.Parse throw.
            var num = a.Skip(2).Where(s => s != "long" && s != "reverse")
                .Select(s => double.Parse(s, CultureInfo.InvariantCulture)).ToArray();
            double offset = num.Length > 1 ? num[1] : 0;
            // The cast truncates a fractional SECONDS, so 2.9 polls for 2 s.
            int seconds = num.Length > 2 ? (int)num[2] : 5;
            bool longPath = a.Contains("long"), reverse = a.Contains("reverse");

            bool ok = rotor.Setup(a[1], 9600, 1, "Example rotor " + a[0], reverse);
            Console.WriteLine("Setup -> {0} Caption=\"{1}\" ErrorMessage=\"{2}\" IsReadable={3} IsReverse={4}",
                ok, rotor.Caption, rotor.ErrorMessage, rotor.IsReadable, rotor.IsReverse);
            // A failed Setup returns before any handler is attached or any aim is made.
            if (!ok) return;
            rotor.EventHandler.HeadingChanged += h => Console.WriteLine("  {0:HH:mm:ss.fff} HeadingChanged {1}", DateTime.Now, h);
            try
            {
                // num[0] is the heading; with no numeric argument this throws
                // IndexOutOfRangeException, and the finally still disposes the rotor.
                if (longPath) rotor.Aim_Long(num[0], offset); else rotor.Aim_Short(num[0], offset);
                Console.WriteLine("{0}({1}, {2}): Last_Set_Dir={3}", longPath ? "Aim_Long" : "Aim_Short", num[0], offset, rotor.Last_Set_Dir);
                // The pause lets the rotor start moving before the first Read, so the printed
                // heading is taken about 1 s after the aim.
                Thread.Sleep(1000);
                Console.WriteLine("Read -> {0}", rotor.Read());
                Console.WriteLine("Poll = true for {0} s", seconds);
                // Polling is on only between these two assignments, so the polling window lasts
                // SECONDS.
                rotor.Poll = true;
                Thread.Sleep(seconds * 1000);
                rotor.Poll = false;
                rotor.Stop();
                Console.WriteLine("Stop");
                Thread.Sleep(500);
                Console.WriteLine("Read -> {0}", rotor.Read());
            }
            finally
            {
                rotor.Dispose();
            }
        }
    }
}
