/*
 * Loads a record's two raw user-field columns into a Userfields object tied to a data source and
 * prints every field with its definition. Each remaining argument is then applied as a rename or
 * an update. Finally the fields and the repacked raw columns are printed again. If setting
 * DataSource throws, only its message is printed.
 */
using System;
using System.Linq;
using LANNONOR.LOGic.Userfields;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// userfields DATASOURCE REC1 REC2 [NAME=VALUE | FROM>TO]...: the record's two user-field
        /// columns unpacked against the log's field definitions, each update (UpdateField) or
        /// rename (RenameField) done, and the fields packed back into the two columns
        /// </summary>
        static void Cmd_userfields(string[] a)
        {
            var u = new Userfields();
            try { u.DataSource = a[0]; }
            catch (Exception e) { Console.WriteLine("DataSource: " + e.Message); return; }
            u.LoadUserfields(a[1], a[2]);
            PrintUserfields(u);
            foreach (string op in a.Skip(3))
            {
                // An argument containing '>' is a rename; any other must contain '=', or IndexOf
                // returns -1 and Substring(0, -1) throws.
                if (op.Contains('>'))
                {
                    // With more than one '>', only the first two pieces are used, e.g. 'A>B>C'
                    // renames A to B.
                    string[] p = op.Split('>');
                    Console.WriteLine("RenameField({0}, {1}) = {2}", p[0], p[1], u.RenameField(p[0], p[1]));
                }
                else
                {
                    // Only the first '=' splits, so 'A=x=y' sets field A to 'x=y'.
                    int i = op.IndexOf('=');
                    u.UpdateField(op.Substring(0, i), op.Substring(i + 1));
                    Console.WriteLine("UpdateField({0}, {1})", op.Substring(0, i), op.Substring(i + 1));
                }
            }
            // Printing again shows the effect of the renames and updates before the columns are
            // read back.
            PrintUserfields(u);
            Console.WriteLine("RawUserfields1 ({0}): {1}", u.RawUserfields1.Length, u.RawUserfields1);
            Console.WriteLine("RawUserfields2 ({0}): {1}", u.RawUserfields2.Length, u.RawUserfields2);
        }

        static void PrintUserfields(Userfields u)
        {
            Console.WriteLine("Count: " + u.Count);
            foreach (Userfields.Field f in u.Fields)
            {
                Userfields.UserDefinedFieldInfo info = u.GetLOGicFieldInfo(f.Name);
                Console.WriteLine("  {0} type {1} value {2} ({3}) text '{4}' enabled {5} defined {6}", f.Name, f.Type, f.Value,
                    f.Value == null ? "null" : f.Value.GetType().Name, f.StringRepresentation, f.Enabled,
                    info == null ? "no" : info.Type + " adif " + info.ADIFName + (info.Upshift ? " upshift" : ""));
            }
        }
    }
}
