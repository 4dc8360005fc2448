/*
 * Wraps directory queries: Exists passes straight through, and FileCount counts matching files,
 * returning null instead of throwing when the directory is missing.
 */
using System.IO;

namespace LANNONOR.UtilFunctions.COM.System.IO
{
    public class Directory
    {
        public bool Exists(string Path) => 
            global::System.IO.Directory.Exists(Path);

        public int? FileCount(string Path, string SearchPattern = "*.*", bool Recurse = false)
        {
            // Only DirectoryNotFoundException is caught, so other failures such as access errors
            // still propagate.
            try
            { return global::System.IO.Directory.GetFiles(Path, SearchPattern, Recurse ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly).Length; }
            catch (DirectoryNotFoundException)
            { return null; }
        }
    }
}
