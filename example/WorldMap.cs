/*
 * Drives a world map server from the command line. It opens the form and hooks console printers to
 * the form's callback events, taking the callback from FormRef only after RunForm. It then centres
 * the map on the home position, loads spots from a comma-separated file, and can draw a path and
 * set the band. Finally it waits, closes the form and disposes the map, printing formExists after
 * each step.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using LANNONOR.LOGic.WorldMap;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// worldmap LAT LON SPOTSFILE [PATHLAT PATHLON [BAND [SECONDS]]]: opens the map at home LAT LON,
        /// adds the spots of SPOTSFILE, draws the path, sets the band, prints the callback events
        /// until Enter (or SECONDS), then closes and disposes the map.
        /// </summary>
        static void Cmd_worldmap(string[] a)
        {
            var map = new COMServer();
            map.RunForm(true);
            MapCallback cb = map.FormRef.Callback;
            cb.SetRig += (f, ftx, m) => Console.WriteLine("event SetRig Freq={0} FreqTX={1} Mode={2}", f, ftx, m);
            cb.SetRotor += d => Console.WriteLine("event SetRotor " + d);
            cb.SetRotorLong += d => Console.WriteLine("event SetRotorLong " + d);
            cb.StopRotor += () => Console.WriteLine("event StopRotor");
            // GoToSpot hands over a byte array, so it is printed as Base64.
            cb.GoToSpot += g => Console.WriteLine("event GoToSpot " + Convert.ToBase64String(g));
            cb.LogSpot += (call, mode, f, ftx, iota, grid, rda, pota) => Console.WriteLine("event LogSpot {0} {1} {2}", call, mode, f);
            cb.ShowInfo += (call, g) => Console.WriteLine("event ShowInfo " + call);

            map.Draw(D(a[0]), D(a[1]));
            // A line is skipped if it is blank after trimming or starts with #; an indented # line
            // is not skipped.
            foreach (string line in File.ReadAllLines(a[2]).Where(l => l.Trim() != "" && !l.StartsWith("#")))
            {
                // A line needs at least 14 fields, else indexing throws; a comma inside the
                // comment splits it, keeping only the text before it.
                string[] f = line.Split(',');
                // Field 12 is the spot's age in minutes, so 5 gives a time five minutes before
                // now.
                var sr = new spotRec
                {
                    Call = f[0], Freq = D(f[1]), FreqTX = D(f[2]), ActualMode = f[3], Band = f[4],
                    Lat = D(f[5]), Lon = D(f[6]), Location = f[7],
                    SpotByCall = f[8], SpotByLat = D(f[9]), SpotByLon = D(f[10]), SpotByLocation = f[11],
                    time = DateTime.UtcNow.AddMinutes(-D(f[12])), Comment = f[13]
                };
                map.AddSpot(sr);
                Console.WriteLine("AddSpot {0} {1} {2} by {3}", sr.Call, sr.Freq, sr.Band, sr.SpotByCall);
            }
            // The path needs both PATHLAT and PATHLON, so at least five arguments.
            if (a.Length > 4)
            {
                map.DrawPath(D(a[3]), D(a[4]));
                Console.WriteLine("DrawPath {0} {1}", a[3], a[4]);
            }
            if (a.Length > 5)
                map.CurrentBand = a[5];
            Console.WriteLine("CurrentBand=" + map.CurrentBand);

            if (a.Length > 6)
                Thread.Sleep((int)(D(a[6]) * 1000));
            else
            {
                Console.WriteLine("Enter closes the map");
                Console.ReadLine();
            }
            map.CloseForm();
            Console.WriteLine("CloseForm formExists=" + map.formExists);
            map.Dispose();
            Console.WriteLine("Dispose formExists=" + map.formExists);
        }
    }
}
