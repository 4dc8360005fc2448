/*
 * Reads an XML file's whole text, passes it to ImportIOTA.Import, and writes the returned string
 * to another file in the same folder.
 */
using System;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using LANNONOR.LOGic;

namespace ReadXMLfromFile
{
    class Class1
    {
        static void Main(string[] args)
        {
            ImportIOTA importIota = new ImportIOTA();
            // ASCII encoding turns any non-ASCII character in the result into '?'.
            File.WriteAllText("D:\\VSProjects\\LANNONOR\\LOGic\\ImportIotaXML\\flatlist.xml",importIota.Import(
            File.ReadAllText("D:\\VSProjects\\LANNONOR\\LOGic\\ImportIotaXML\\fulllist.xml")),Encoding.ASCII);
            // Waits for a key so the console stays open.
            Console.WriteLine("Press a key...");
            Console.ReadKey();
        }
    }
}
