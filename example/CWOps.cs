/*
 * Imports CWOps member rows from the given spreadsheet with Importer, prints each member's fields
 * on one line, then the number of members returned.
 */
using System;
using LANNONOR.ImportCWOps;

namespace Example
{
    static partial class Program
    {
        /// <summary>cwops FILE.xlsx</summary>
        static void Cmd_cwops(string[] a)
        {
            var members = new Importer().Import(a[0]);
            foreach (var m in members)
                Console.WriteLine("call={0} number={1} name={2} dxcc={3} state={4} prov={5} url={6}",
                    m.CallSign, m.Number, m.Name, m.DXCC, m.State, m.VEProv, m.URL);
            Console.WriteLine("{0} members", members.Length);
        }
    }
}
