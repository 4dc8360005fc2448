/*
 * Reports whether a file exists by delegating to System.IO.File.Exists.
 */
using System.IO;

namespace LANNONOR.UtilFunctions.COM.System.IO
{
    public class File
    {
        public bool Exists(string Path) => 
            global::System.IO.File.Exists(Path);
    }
}
