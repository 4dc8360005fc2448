using System;
using System.Linq;
using LOGicModel;
using LOGicModel.HamObjects;

namespace Example
{
    static partial class Program
    {
        /// <summary>bands DATASOURCE FREQ...: the band row GetBand finds for each frequency (MHz) and GetBandName</summary>
        static void Cmd_bands(string[] a)
        {
            var bands = new Bands();
            try { bands.DataSource = a[0]; }
            catch (Exception e) { Console.WriteLine("DataSource: " + e.Message); return; }
            foreach (string f in a.Skip(1))
            {
                Bandmstr b = bands.GetBand(D(f));
                Console.WriteLine("{0}: GetBandName={1} GetBand={2}", f, bands.GetBandName(D(f)),
                    b == null ? "null" : b.Band + " " + b.Freq_L + "-" + b.Freq_H + " " + b.Dflt_Mode);
            }
        }

        /// <summary>modes DATASOURCE MODE...: each mode's row, rig mode and family, equality with the first, then the modes sorted (ModeComparable)</summary>
        static void Cmd_modes(string[] a)
        {
            var modes = new Modes();
            try { modes.DataSource = a[0]; }
            catch (Exception e) { Console.WriteLine("DataSource: " + e.Message); return; }
            foreach (string m in a.Skip(1))
            {
                Mode row = modes.GetByActualMode(m);
                ModeComparable mc = m;
                Console.WriteLine("'{0}': GetByActualMode={1} GetRigModeFromActualMode={2} BaseMode={3} =={4}:{5}", m,
                    row == null ? "null" : row.Actualmode + " (adif " + row.Adifmode + ", rig " + row.Rigmode + ")",
                    modes.GetRigModeFromActualMode(m), mc.BaseMode, a[1], mc == a[1]);
            }
            Console.WriteLine("sorted: " + string.Join(" ", a.Skip(1).Select(x => (ModeComparable)x).OrderBy(x => x)));
        }

        /// <summary>quote TEXT...: each text quoted for VFP SQL (VFPSQLQuote)</summary>
        static void Cmd_quote(string[] a)
        {
            foreach (string s in a)
                Console.WriteLine(s.VFPSQLQuote());
        }
    }
}
