/*
 * Drives a band map window through its COM server. It opens the form, subscribes to its rig and
 * rotor callbacks, adds spots parsed from a comma-separated file, tunes, prints the rows the map
 * shows, then waits and closes it. Each file line needs eleven fields in this order: call, RX and
 * TX frequency, mode, band, spotter, age in seconds, award, sub-award, award status name and
 * comment. Blank lines and lines starting with # are skipped.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using LANNONOR.LOGic.BandMap;
using AwardStatus = LANNONOR.LOGic.WorldMap.AwardStatus;
using spotRec = LANNONOR.LOGic.WorldMap.spotRec;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// bandmap SPOTSFILE MHZ [SECONDS]: opens the band map, adds the spots of SPOTSFILE between
        /// Suspend and Resume, tunes to MHZ, prints the rows and the callback events until Enter
        /// (or SECONDS), then closes and disposes the band map.
        /// </summary>
        static void Cmd_bandmap(string[] a)
        {
            var bm = new COMServer();
            bm.RunForm(true);
            bm.Callback.SetRig += (f, ftx, m) => Console.WriteLine("event SetRig Freq={0} FreqTX={1} Mode={2}", f, ftx, m);
            bm.Callback.SetRotor += d => Console.WriteLine("event SetRotor " + d);

            bm.Suspend();
            Console.WriteLine("Suspend");
            foreach (string line in File.ReadAllLines(a[0]).Where(l => l.Trim() != "" && !l.StartsWith("#")))
            {
                string[] f = line.Split(',');
                // The spot time is now minus the age column, e.g. 90 stamps the spot 90 seconds
                // ago; the status text must name an AwardStatus member or Enum.Parse throws.
                var sr = new spotRec
                {
                    Call = f[0], Freq = D(f[1]), FreqTX = D(f[2]), ActualMode = f[3], Band = f[4], SpotByCall = f[5],
                    time = DateTime.UtcNow.AddSeconds(-D(f[6])), Award = f[7], SubAward = f[8],
                    AwardBandModeStatus = (AwardStatus)Enum.Parse(typeof(AwardStatus), f[9]), Comment = f[10]
                };
                bm.AddSpot(sr);
                Console.WriteLine("AddSpot {0} {1} {2} {3}s ago", sr.Call, sr.Freq, sr.ActualMode, f[6]);
            }
            bm.Resume();
            Console.WriteLine("Resume");
            bm.Tune(D(a[1]));
            Console.WriteLine("Tune " + a[1]);
            // A half-second pause before the rows are read.
            Thread.Sleep(500);
            // The spot rows belong to the form, so they are read on the form's thread through
            // Invoke.
            bm.FormRef.Invoke(new Action(() =>
            {
                foreach (Spot s in bm.FormRef.bandMap1.spots)
                    Console.WriteLine("row {0,-10} {1,-8} age {2,4}s {3}", s.Freq, s.Call == "" ? "(rig)" : s.Call, s.Age, s.AwardBandModeStatus);
            }));

            // A third argument sets the wait, its value times 1000 milliseconds; without it the
            // map stays open until Enter.
            if (a.Length > 2)
                Thread.Sleep((int)(D(a[2]) * 1000));
            else
            {
                Console.WriteLine("Enter closes the band map");
                Console.ReadLine();
            }
            bm.CloseForm();
            // formExists is printed after CloseForm and again after Dispose to show the state at
            // each step.
            Console.WriteLine("CloseForm formExists=" + bm.formExists);
            bm.Dispose();
            Console.WriteLine("Dispose formExists=" + bm.formExists);
        }
    }
}
