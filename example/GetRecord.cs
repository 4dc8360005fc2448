using System;
using System.Globalization;
using System.Linq;
using LANNONOR.LOGic.EntityFramework;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// getrecord LOGDATA DATA LOOKUP ARGS: one GetRecord lookup (lists FIELD VALUE, listsbymisc
        /// FIELD MISC, memberships FIELD CALL, membershipsallbycall CALL, logfields FIELD,
        /// radiomembychannel CATEGORY CHANNEL, radiomembyfreq CATEGORY FREQ, radiomembycomment
        /// CATEGORY COMMENT), the record's set fields printed
        /// </summary>
        static void Cmd_getrecord(string[] a)
        {
            var g = new GetRecord { LogDataDataSource = a[0], DataDataSource = a[1] };
            try
            {
                switch (a[2].ToLowerInvariant())
                {
                    case "lists": PrintRecord(g.Lists(a[3], a[4])); break;
                    case "listsbymisc": PrintRecord(g.ListsByMisc(a[3], a[4])); break;
                    case "memberships": PrintRecord(g.Memberships(a[3], a[4])); break;
                    case "membershipsallbycall":
                        var all = g.MembershipsAllByCall(a[3]);
                        Console.WriteLine(all.Length + " membership(s)");
                        foreach (var m in all) PrintRecord(m);
                        break;
                    case "logfields": PrintRecord(g.LogFields(a[3])); break;
                    case "radiomembychannel": PrintRecord(g.RadiomemByChannel(a[3], int.Parse(a[4]))); break;
                    case "radiomembyfreq": PrintRecord(g.RadiomemByFreq(a[3], decimal.Parse(a[4], CultureInfo.InvariantCulture))); break;
                    case "radiomembycomment": PrintRecord(g.RadiomemByComment(a[3], a[4])); break;
                    default: Console.WriteLine("unknown lookup " + a[2]); break;
                }
            }
            catch (Exception e) { Console.WriteLine("GetRecord: " + e.Message); }
        }

        /// <summary>logsources: Enums' log source numbers and their descriptions, then those of the numbers given</summary>
        static void Cmd_logsources(string[] a)
        {
            var enums = new Enums();
            foreach (var p in typeof(Log.SourceEnums).GetProperties())
            {
                int n = (int)p.GetValue(enums.Log.Source);
                Console.WriteLine("{0}={1}: {2}", p.Name, n, enums.Log.GetSourceDescription(n));
            }
            foreach (string s in a)
                Console.WriteLine("{0}: '{1}'", s, enums.Log.GetSourceDescription(int.Parse(s)));
        }

        /// <summary>Prints a record's properties that hold a value (not null, "", false or 0).</summary>
        static void PrintRecord(object o)
        {
            Console.WriteLine(o.GetType().Name + ": " + string.Join(" ", o.GetType().GetProperties()
                .Select(p => new { p.Name, V = p.GetValue(o) })
                .Where(x => x.V != null && !new[] { "", "False", "0" }.Contains(x.V.ToString()))
                .Select(x => x.Name + "=" + Convert.ToString(x.V, CultureInfo.InvariantCulture))));
        }
    }
}
