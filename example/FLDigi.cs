/*
 * Tests the connection to FLDigi first and stops with the unwound exception messages if that
 * fails. Otherwise it reads the version, frequency, mode and transmit state, and sets frequency
 * and mode from the arguments or from the 7.035 MHz and LSB defaults. It reads both back through
 * the main and log interfaces, queues transmit text and prints the received text and data.
 */
using System;
using System.Globalization;
using LANNONOR.LOGic.FLDigi;

namespace Example
{
    static partial class Program
    {
        /// <summary>fldigi [MHZ MODE TEXT]: talks to FLDigi's XML-RPC server on localhost:7362</summary>
        static void Cmd_fldigi(string[] a)
        {
            var ifc = new Ifc();
            Exception ex = ifc.TestConnection();
            Console.WriteLine("TestConnection: " + (ex == null ? "ok" : ifc.WalkExceptionMessages(ex)));
            if (ex != null)
                return;
            Console.WriteLine("version={0} frequency={1} MHz mode={2} trx={3}",
                ifc.FLDigi.version(), ifc.LOGic.main.get_frequency(), ifc.Rig.get_mode(), ifc.LOGic.main.get_trx_state());
            // The frequency is parsed with the invariant culture, so it is always written with a
            // decimal point, e.g. 14.070.
            Console.WriteLine("set_frequency returned {0}", ifc.LOGic.main.set_frequency(a.Length > 0 ? double.Parse(a[0], CultureInfo.InvariantCulture) : 7.035));
            ifc.Rig.set_mode(a.Length > 1 ? a[1] : "LSB");
            Console.WriteLine("frequency={0} MHz mode={1} log frequency={2}", ifc.LOGic.main.get_frequency(), ifc.Rig.get_mode(), ifc.LOGic.log.get_frequency());
            string text = a.Length > 2 ? a[2] : "CQ CQ DE TEST";
            ifc.Text.add_tx(text);
            Console.WriteLine("add_tx: [{0}]", text);
            Console.WriteLine("rx text: [{0}]", ifc.LOGic.text.get_rx_all());
            Console.WriteLine("rx data: [{0}]", ifc.LOGic.rx.get_data());
        }
    }
}
