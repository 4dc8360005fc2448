using System;
using System.IO;

namespace Example
{
    static partial class Program
    {
        /// <summary>zip ZIPFILE ENTRY [OUTFILE]: entry count, exists, the entry as a string and extracted to a file</summary>
        static void Cmd_zip(string[] a)
        {
            var z = new LANNONOR.Zip.Zip();
            Console.WriteLine("EntryCount: " + z.EntryCount(a[0]));
            bool exists = z.DoesEntryExist(a[0], a[1]);
            Console.WriteLine("DoesEntryExist: " + exists);
            if (!exists)
                return;
            Console.WriteLine("UnzipEntryToString:\n" + z.UnzipEntryToString(a[0], a[1]));
            string outFile = a.Length > 2 ? a[2] : Path.GetFileName(a[1]);
            z.UnzipEntryToFile(a[0], a[1], outFile);
            Console.WriteLine("UnzipEntryToFile: {0} ({1} bytes)", outFile, new FileInfo(outFile).Length);
        }
    }
}
