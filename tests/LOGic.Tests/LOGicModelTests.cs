/*
 * TempLogDatabase builds a fresh SQLite file, log.db, in a unique temp folder from the
 * LOGicModel.sql script in the test base directory plus the SQL rows given; Dispose clears
 * connection pools before deleting the folder. LOGicModelTests use it for Bands and Modes lookups,
 * and also test ModeComparable grouping and order, VFPSQLQuote's choice of delimiter, and the
 * error when DataSource names a folder.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using LOGicModel;
using LOGicModel.HamObjects;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>A log database made from 022's LOGicModel.sql in a temp folder, with the rows given.</summary>
    public sealed class TempLogDatabase : IDisposable
    {
        /// <summary>
        /// A new GUID per instance, so no two databases share a folder.
        /// </summary>
        public readonly string Folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "logdb-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Folder itself holds no database, which tests use to get "unable to open database file".
        /// </summary>
        public string Path => System.IO.Path.Combine(Folder, "log.db");

        public TempLogDatabase(string rows)
        {
            Directory.CreateDirectory(Folder);
            string script = File.ReadAllText(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOGicModel.sql"));
            using (var c = new SQLiteConnection("Data Source=" + Path))
            {
                c.Open();
                // Script and rows run as one command text, statement after statement.
                using (var cmd = new SQLiteCommand(script + rows, c)) cmd.ExecuteNonQuery();
            }
        }

        public void Dispose()
        {
            // Pooled connections can keep log.db open; clearing them lets the folder be deleted.
            SQLiteConnection.ClearAllPools();
            Directory.Delete(Folder, true);
        }
    }

    public class LOGicModelTests
    {
        [Fact]
        public void BandsAndModesLookUpTheDatabase()
        {
            using (var db = new TempLogDatabase(@"
                INSERT INTO Bandmstr (Freq_L, Freq_H, Band) VALUES (14.0, 14.35, '20M'), (14.07, 14.1, '20M DIGI'), (7.0, 7.3, '40M'), (7.3, 7.35, '40M SWBC');
                INSERT INTO Mode (Actualmode, Rigmode) VALUES ('PSK31', 'USB-D'), ('FT8', ' ');"))
            {
                var bands = new Bands { DataSource = db.Path };
                // 14.08 lies in both 14.0–14.35 and 14.07–14.1; the narrower band is returned.
                Assert.Equal("20M DIGI", bands.GetBandName(14.08));    // nested sub-band wins
                Assert.Equal("20M", bands.GetBand(14.2).Band);
                // 7.3 is the top of 40M and the bottom of 40M SWBC; the row with the higher Freq_L
                // wins.
                Assert.Equal("40M SWBC", bands.GetBandName(7.3));      // shared edge: higher Freq_L
                Assert.Null(bands.GetBand(10.1));
                Assert.Equal("", bands.GetBandName(10.1));

                var modes = new Modes { DataSource = db.Path };
                // The input is trimmed; a blank Rigmode or a missing row returns the actual mode
                // itself, and GetByActualMode matches case exactly, so "psk31" finds nothing.
                Assert.Equal("USB-D", modes.GetRigModeFromActualMode(" PSK31 "));
                Assert.Equal("FT8", modes.GetRigModeFromActualMode("FT8 "));   // blank Rigmode
                Assert.Equal("CW", modes.GetRigModeFromActualMode("CW"));      // no row
                Assert.Null(modes.GetByActualMode("psk31"));
            }
        }

        [Fact]
        public void ModeComparableGroupsFamilies()
        {
            // Equality is by family: USB equals LSB, CWR equals CW, RTTYU equals RTTY.
            Assert.True((ModeComparable)"usb" == "LSB");
            Assert.True((ModeComparable)"CWR" == "cw");
            Assert.True((ModeComparable)"RTTYU" == "RTTY");
            Assert.False((ModeComparable)"FT8" == "FT4");
            // Sorting puts the CW family first, then RTTY, then LSB and USB.
            Assert.Equal(new[] { "CW", "CWN", "RTTY", "LSB", "USB" },
                new ModeComparable[] { "USB", "RTTY", "CWN", "LSB", "CW" }.OrderBy(x => x).Select(x => (string)x));
            var none = new ModeComparable(null);
            // A null mode sorts after any named mode and equals itself.
            Assert.Equal(new[] { -1, 1, 0 }, new[] { ((ModeComparable)"CW").CompareTo(none), none.CompareTo("CW"), none.CompareTo(none) });
        }

        [Fact]
        public void VFPSQLQuoteTakesTheFirstAbsentDelimiter()
        {
            // The first delimiter absent from the text is used, in the order ", ', [ ]; with
            // brackets, any [ and ] in the text become ( and ).
            Assert.Equal("\"a'b\"", "a'b".VFPSQLQuote());
            Assert.Equal("'a\"b'", "a\"b".VFPSQLQuote());
            Assert.Equal("[a\"b'c]", "a\"b'c".VFPSQLQuote());
            Assert.Equal("[(a)\"b'c]", "[a]\"b'c".VFPSQLQuote());
        }

        [Fact]
        public void DataSourceWithNoDatabaseGivesTheMessage()
        {
            using (var db = new TempLogDatabase(""))
            {
                var e = Assert.Throws<Exception>(() => new Bands { DataSource = db.Folder });
                Assert.Contains("unable to open database file", e.Message);
                Assert.Null(e.InnerException);
                Assert.Contains("unable to open database file", Assert.Throws<Exception>(() => new Modes { DataSource = db.Folder }).Message);
            }
        }
    }
}
