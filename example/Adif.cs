/*
 * Opens an ADIF file, prints its header fields and record count, then pulls record strings one at
 * a time, parses each into its own ADIFRecord and prints its fields. Finally it re-parses the
 * first record string and prints what ExportRecord builds from it. If Open fails, only
 * ErrorMessage is printed and nothing is read.
 */
using System;
using LANNONOR.UtilFunctions.HamFunctions.ADIF;

namespace Example
{
    static partial class Program
    {
        /// <summary>adif FILE: header fields, record count, each record's fields, the first record exported</summary>
        static void Cmd_adif(string[] a)
        {
            var f = new ADIFFile();
            if (!f.Open(a[0]))
            {
                Console.WriteLine("Open failed: " + f.ErrorMessage);
                return;
            }
            foreach (Field h in f.HeaderFields.Fields)
                Console.WriteLine("header {0} ({1}) = {2}", h.Name, h.Type, h.StringRepresentation);
            Console.WriteLine("RecordCount: " + f.RecordCount);
            string first = null;
            // The loop ends at the first null from GetNextRecord.
            for (string rec = f.GetNextRecord(); rec != null; rec = f.GetNextRecord())
            {
                // Only the first record's raw text is kept; later records leave it unchanged.
                first = first ?? rec;
                var r = new ADIFRecord();
                r.ImportRecord(rec);
                Console.WriteLine("record:");
                foreach (Field fld in r.Fields)
                    Console.WriteLine("  {0} ({1}) = {2} [{3}]", fld.Name, fld.Type, fld.StringRepresentation, fld.Value);
            }
            // With no records, first stays null and no export is printed.
            if (first != null)
            {
                var r = new ADIFRecord();
                r.ImportRecord(first);
                Console.WriteLine("ExportRecord: " + r.ExportRecord());
            }
        }
    }
}
