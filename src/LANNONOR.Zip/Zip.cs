using System;
using System.IO;
using System.IO.Compression;
using System.Linq;

namespace LANNONOR.Zip
{
    /// <summary>
    /// Each method opens, reads and disposes the archive per call, so no archive handle outlives a
    /// call and repeated calls reread the file.
    /// </summary>
    public class Zip
    {

        /// <summary>
        /// Unzips a given entry from a given ZIP file and returns it as a string.
        /// </summary>
        /// <param name="ZIPLibrary">The full path to a ZIP file</param>
        /// <param name="FileToExtract">The name of a file within the ZIP file</param>
        /// <returns>Contents of the file as a string</returns>
        public string UnzipEntryToString(string ZIPLibrary, string FileToExtract)
        {
            // Read mode needs only read access, so a read-only file opens and the file is never rewritten.
            using (var Archive = ZipFile.Open(ZIPLibrary, ZipArchiveMode.Read))
            {
                // An archive with zero entries raises this same message, even when the file exists
                // and is a valid ZIP.
                if (Archive.Entries.Count == 0) throw new Exception(FileToExtract + " does not exist or is not a .ZIP file");

                var CurrentFile = Archive.GetEntryCaseless(FileToExtract);
                if (CurrentFile == null) throw new Exception(FileToExtract + " not found in " + ZIPLibrary);
                
                // StreamReader defaults to UTF-8 and honours a byte-order mark; other encodings
                // may decode wrongly.
                using (var Reader = new StreamReader(CurrentFile.Open()))
                {
                    return Reader.ReadToEnd(); 
                }
            }
        }


        /// <summary>
        /// Unzips a given entry from a given ZIP file and returns it as a byte array.
        /// </summary>
        /// <param name="ZIPLibrary">The full path to a ZIP file</param>
        /// <param name="FileToExtract">The name of a file within the ZIP file</param>
        /// <returns>Contents of the file as a byte array</returns>
        public byte[] UnzipEntryToByteArray(string ZIPLibrary, string FileToExtract)
        {
            using (var Archive = ZipFile.Open(ZIPLibrary, ZipArchiveMode.Read))
            {
                if (Archive.Entries.Count == 0) throw new Exception(FileToExtract + " does not exist or is not a .ZIP file");

                var CurrentFile = Archive.GetEntryCaseless(FileToExtract);
                if (CurrentFile == null) throw new Exception(FileToExtract + " not found in " + ZIPLibrary);
                
                // Disposing the entry stream before the archive matters; the outer using closes
                // the archive only after this block ends.
                using (var Reader = CurrentFile.Open())              
                {
                    using (var MemStream = new MemoryStream())
                    {
                        Reader.CopyTo(MemStream);
                        return MemStream.ToArray();
                    }
                }
            }
        }


        /// <summary>
        /// Unzips a given entry from a given ZIP file and returns it as an int array.
        /// </summary>
        /// <param name="ZIPLibrary">The full path to a ZIP file</param>
        /// <param name="FileToExtract">The name of a file within the ZIP file</param>
        /// <returns>Contents of the file as an int array</returns>
        public int[] UnzipEntryToIntArray(string ZIPLibrary, string FileToExtract)
        {
            return convertByteToInt(UnzipEntryToByteArray(ZIPLibrary, FileToExtract));
        }


        /// <summary>
        /// Converts an array of bytes to an array of ints
        /// </summary>
        /// <returns>Converted contents of the array as an int array</returns>
        public int[] convertByteToInt(byte[] b)
        {
            // Each byte widens to one int in 0..255 with no sign extension, so {0xFF, 0x01}
            // becomes {255, 1}; an empty array yields an empty result.
            int[] Result = new int[b.Length];
            for (int i = 0; i < b.Length; i++ )
            {
                Result[i] = b[i];
            }
            return Result;
        }


        /// <summary>
        /// Doesn't return anything, just simply extracts the file within the archive to a file on disk, overwriting it if present.
        /// </summary>
        /// <param name="ZIPLibrary">The full path to a ZIP file</param>
        /// <param name="FileToExtract">The name of a file within the ZIP file</param>
        /// <param name="SaveToFileName">The full path to the new file</param>
        public void UnzipEntryToFile(string ZIPLibrary, string FileToExtract, string SaveToFileName)
        {
            using (var Archive = ZipFile.Open(ZIPLibrary, ZipArchiveMode.Read))
            {
                if (Archive.Entries.Count == 0) throw new Exception(FileToExtract + " does not exist or is not a .ZIP file");

                var CurrentFile = Archive.GetEntryCaseless(FileToExtract);
                if (CurrentFile == null) throw new Exception(FileToExtract + " not found in " + ZIPLibrary);

                // Passing true overwrites an existing file at SaveToFileName instead of throwing.
                CurrentFile.ExtractToFile(SaveToFileName, true);
            }
        }

        /// <summary>
        /// Doesn't throw exception if the entry doesn't exist
        /// </summary>
        /// <param name="ZIPLibrary">The full path to a ZIP file</param>
        /// <param name="FileToExtract">The name of a file within the ZIP file</param>
        /// <returns>True if entry exists within ZIP file, else false.</returns>
        public bool DoesEntryExist(string ZIPLibrary, string FileToExtract)
        {
            using (var Archive = ZipFile.Open(ZIPLibrary, ZipArchiveMode.Read))
            {
                // An empty archive throws rather than returning false, so this only avoids an
                // exception for a missing entry.
                if (Archive.Entries.Count == 0) throw new Exception(FileToExtract + " does not exist or is not a .ZIP file");
                    
                return (Archive.GetEntryCaseless(FileToExtract) != null);
            }
        }

        /// <summary>
        /// Simply returns the count of entries in the ZIP file
        /// </summary>
        /// <param name="ZIPLibrary">The full path to a ZIP file</param>
        public int EntryCount(string ZIPLibrary)
        {
            using (var Archive = ZipFile.Open(ZIPLibrary, ZipArchiveMode.Read))
            {
                // Directory entries are counted too, since Entries lists every record in the
                // archive.
                return Archive.Entries.Count;
            }
        }

    }
}
