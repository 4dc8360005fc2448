/*
 * Measures distance and bearings from the first coordinate pair to the second with WhereItIs, then
 * asks for the point at a given bearing and distance.
 */
using System;
using System.Globalization;
using LANNONOR.LOGic;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// Invariant culture makes '.' the decimal separator whatever the system locale, so '51.5'
        /// parses the same everywhere.
        /// </summary>
        static double D(string s) { return double.Parse(s, CultureInfo.InvariantCulture); }

        /// <summary>whereitis LAT1 LON1 LAT2 LON2 [BEARING KM]</summary>
        static void Cmd_whereitis(string[] a)
        {
            var w = new WhereItIs(D(a[0]), D(a[1]));
            w.SetCoords(D(a[2]), D(a[3]));
            Console.WriteLine("miles={0:F1} km={1:F1} nm={2:F1} bearing={3:F1} cardinal={4} cardinal16={5} return={6:F1} reverse={7:F1}",
                w.DXMiles, w.DXKm, w.DXNauticalMiles, w.Bearing, w.Cardinal, w.Cardinal16, w.ReturnBearing(), w.ReverseBearing(w.Bearing));
            // Without BEARING and KM, the computed bearing and kilometre distance are used.
            LatLon p = w.LatLonAtDestination(a.Length > 4 ? D(a[4]) : w.Bearing, a.Length > 5 ? D(a[5]) : w.DXKm);
            Console.WriteLine("destination lat={0:F3} lon={1:F3}", p.Lat, p.Lon);
        }
    }
}
