using System.IO.Compression;
using System.Linq;

namespace LANNONOR.Zip
{
    public static class extensions
    {
        /// <summary>
        /// Gets an entry from a ZIP archive by its name, ignoring case
        /// </summary>
        /// <param name="Archive">ZIP archive</param>
        /// <param name="FileToExtract">The name of the file within the archive</param>
        /// <returns>ZipArchiveEntry, the file within the archive</returns>
        public static ZipArchiveEntry GetEntryCaseless(this ZipArchive Archive, string FileToExtract)
        {
            // Matches on Name, the part after the last slash, so entries in different folders with
            // the same file name collide and the first one in archive order wins.
            return Archive.Entries.FirstOrDefault(x => x.Name.ToLower() == FileToExtract.ToLower());
        }
    }
}
