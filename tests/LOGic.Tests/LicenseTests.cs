/*
 * Checks how License reads the single *.license file in the current folder. It covers the version
 * inferred from which date keys are present, the callsign and dates it derives, the key string it
 * builds, and the errors for zero or two files. Each case writes its file into a new temporary
 * folder that InTempDir makes current. The last case checks Encryption.Encrypt on its own.
 */
using System;
using System.IO;
using System.Text;
using LANNONOR.Encryption2;
using LANNONOR.LOGic.License;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>License reads the current folder, so these tests change it (one at a time).</summary>
    [Collection("CurrentDirectory")]
    public class LicenseTests
    {
        /// <summary>
        /// Runs body with a new, empty temporary folder as the current directory and returns its
        /// result. The finally block restores the previous folder before deleting the temporary
        /// one, also after an assertion throws, so later tests are never left in a deleted
        /// directory.
        /// </summary>
        static T InTempDir<T>(Func<string, T> body)
        {
            string old = Directory.GetCurrentDirectory();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            Directory.SetCurrentDirectory(dir);
            try { return body(dir); }
            finally { Directory.SetCurrentDirectory(old); Directory.Delete(dir, true); }
        }

        /// <summary>
        /// Writes the lines as the only license file in the folder, then constructs License with a
        /// password while that folder is current.
        /// </summary>
        static License Read(params string[] lines)
        {
            return InTempDir(dir =>
            {
                File.WriteAllLines(Path.Combine(dir, "x.license"), lines);
                return new License("password");
            });
        }

        [Fact]
        public void Version2WithWrongKeyIsNotValid()
        {
            // The callsign list is padded with spaces. Only its first entry becomes Callsign, and
            // the trimmed list goes into the key string.
            License l = Read("[License]", "Product=P", "CustNo=1", "Callsigns= K1ABC,W1XYZ ",
                "LicenseIssued=20240115", "FName=A", "LName=B", "Key=00FF");
            Assert.Equal(2, l.LicenseVersion);
            Assert.Equal("K1ABC", l.Callsign);
            Assert.Equal(new DateTime(2024, 1, 15), l.LicenseIssuedDate);
            // For this version expiry is one year after LicenseIssued: 2024-01-15 gives
            // 2025-01-15.
            Assert.Equal(new DateTime(2025, 1, 15), l.ExpiresDate);
            // Decoded, the key string is Product, CustNo, the trimmed Callsigns, LicenseIssued,
            // then LName before FName: P + 1 + K1ABC,W1XYZ + 20240115 + B + A.
            Assert.Equal("P1K1ABC,W1XYZ20240115BA", Encoding.ASCII.GetString(Convert.FromBase64String(l.KeyString)));
            // The Key line does not match, so the license is not valid even though every field
            // parsed.
            Assert.False(l.LicenseValid);
        }

        [Fact]
        public void Version1TakesIssuedFromUpdatesThrough()
        {
            // With UpdatesThrough and Expires instead of LicenseIssued, the file is read as
            // version 1.
            License l = Read("[License]", "Product=P", "CustNo=1", "Callsigns=G3ZZZ",
                "UpdatesThrough=20200301", "Expires=20301231", "Key=00FF");
            Assert.Equal(1, l.LicenseVersion);
            // The issued date is taken as one year before UpdatesThrough: 20200301 becomes
            // 20190301.
            Assert.Equal("20190301", l.LicenseIssued);
            // In version 1 the Expires line is read directly rather than derived from the issued
            // date.
            Assert.Equal(new DateTime(2030, 12, 31), l.ExpiresDate);
            Assert.False(l.LicenseValid);
            // A LicenseValid line in the file does not make the license valid, also when License
            // is built without a password.
            Assert.False(InTempDir(dir =>
            {
                File.WriteAllLines(Path.Combine(dir, "x.license"), new[] { "[License]", "Callsigns=G3ZZZ",
                    "UpdatesThrough=20200301", "LicenseValid=True" });
                return new License();
            }).LicenseValid);
        }

        [Fact]
        public void NoFileAndTwoFilesThrow()
        {
            // Both failures throw a plain Exception whose message starts with a fixed phrase; in
            // the second case two empty files are enough to trigger it.
            Assert.StartsWith("No license file found", InTempDir(dir => Assert.Throws<Exception>(() => new License("p"))).Message);
            Assert.StartsWith("More than one license file found", InTempDir(dir =>
            {
                File.WriteAllText(Path.Combine(dir, "a.license"), "");
                File.WriteAllText(Path.Combine(dir, "b.license"), "");
                return Assert.Throws<Exception>(() => new License("p"));
            }).Message);
        }

        [Fact]
        public void EncryptIsDeterministicAndDependsOnPassword()
        {
            byte[] data = Encoding.UTF8.GetBytes("some data");
            // The same data and password give the same bytes, a different password gives different
            // bytes, and the 9 input bytes come out as 16.
            byte[] a = Encryption.Encrypt(data, "one");
            Assert.Equal(a, Encryption.Encrypt(data, "one"));
            Assert.NotEqual(a, Encryption.Encrypt(data, "two"));
            Assert.Equal(16, a.Length);
        }
    }
}
