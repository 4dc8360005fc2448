/*
 * Sets an ADIF mapper's data source from the first argument, then prints two lookups for each name
 * after the second argument: the log field for that ADIF name under the DXCC number given second,
 * and the ADIF info for the name as a log field. FieldText prints a missing result as "null".
 */
using System;
using System.Linq;
using LANNONOR.LOGic.ADIF;

namespace Example
{
    static partial class Program
    {
        /// <summary>adifmap DATASOURCE DXCC NAME...: each ADIF name's log field (GetLOGicAdifFieldInfo) and each log field's ADIF info (GetLOGicFieldInfo)</summary>
        static void Cmd_adifmap(string[] a)
        {
            var adif = new ADIF();
            // A data source that throws ends the command with its message before any lookup.
            try { adif.DataSource = a[0]; }
            catch (Exception e) { Console.WriteLine("DataSource: " + e.Message); return; }
            foreach (string name in a.Skip(2))
            {
                // a[1] is parsed for every name, so a non-numeric DXCC throws at the first name.
                Console.WriteLine("{0}: GetLOGicAdifFieldInfo(dxcc {1})={2} GetLOGicFieldInfo={3}", name, a[1],
                    FieldText(adif.GetLOGicAdifFieldInfo(name, int.Parse(a[1]))), FieldText(adif.GetLOGicFieldInfo(name)));
            }
        }

        static string FieldText(ADIF.FieldInfo f)
        {
            return f == null ? "null" : string.Format("{0} (adif {1}, type {2}, user {3}, upshift {4}, import {5}, export {6}, dxcc state {7})",
                f.Name, f.ADIFName, f.Type, f.User, f.Upshift, f.Import, f.Export, f.DXCCState);
        }
    }
}
