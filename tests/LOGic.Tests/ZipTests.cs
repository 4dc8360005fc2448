/*
 * Tests the Zip helper against an archive built with ZipFile. It counts entries, checks that an
 * entry exists and extracts it to a string, a file and a byte array, all by file name without
 * regard to case or folder.
 */
using System;
using System.IO;
using System.IO.Compression;
using Xunit;

namespace LOGic.Tests
{
    public class ZipTests
    {
        [Fact]
        public void EntriesCountExistAndExtractIgnoringCase()
        {
            // A unique temp folder keeps parallel runs apart, and it is deleted at the end.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(Path.Combine(dir, "in", "sub"));
            File.WriteAllText(Path.Combine(dir, "in", "sub", "Cty.DAT"), "K1AB;W1XYZ");
            string zipFile = Path.Combine(dir, "t.zip");
            // The only entry is sub/Cty.DAT, so lookups by "cty.dat" must match the name ignoring
            // both the folder and case.
            ZipFile.CreateFromDirectory(Path.Combine(dir, "in"), zipFile);

            var z = new LANNONOR.Zip.Zip();
            Assert.Equal(1, z.EntryCount(zipFile));
            Assert.True(z.DoesEntryExist(zipFile, "cty.dat"));
            Assert.False(z.DoesEntryExist(zipFile, "none.dat"));
            Assert.Equal("K1AB;W1XYZ", z.UnzipEntryToString(zipFile, "CTY.dat"));
            z.UnzipEntryToFile(zipFile, "cty.dat", Path.Combine(dir, "out.dat"));
            Assert.Equal("K1AB;W1XYZ", File.ReadAllText(Path.Combine(dir, "out.dat")));
            // Each byte becomes an int with the same value.
            Assert.Equal(new[] { 75, 49 }, z.convertByteToInt(new byte[] { 75, 49 }));
            Assert.Contains("not found", Assert.Throws<Exception>(() => z.UnzipEntryToString(zipFile, "none.dat")).Message);
            // Extraction is expected to work while another read stream holds the archive open.
            using (File.OpenRead(zipFile))
                Assert.Equal(10, z.UnzipEntryToByteArray(zipFile, "cty.dat").Length);
            Directory.Delete(dir, true);
        }
    }
}
