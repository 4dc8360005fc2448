using System;
using System.IO;
using LANNONOR.LOGic;

namespace Example
{
    static partial class Program
    {
        /// <summary>iota XMLFILE: the IOTA group list converted to the flat list</summary>
        static void Cmd_iota(string[] a)
        {
            Console.WriteLine(new ImportIOTA().Import(File.ReadAllText(a[0])));
        }
    }
}
