/*
 * Tests GetRecord lookups against a TempLogDatabase seeded with Rows. Both data sources point at
 * the same file, except in the test that points the log source at the folder to show which lookups
 * read which source. Lists ignores case and surrounding spaces in its arguments, and a miss
 * returns a blank record rather than null. The last test covers the source descriptions of
 * Enums().Log.
 */
using System;
using LANNONOR.LOGic.EntityFramework;
using Xunit;

namespace LOGic.Tests
{
    public class GetRecordTests
    {
        /// <summary>
        /// One list entry, two memberships for the same call, one log field and two radio memories
        /// in category MEM; each test builds its own database from these rows.
        /// </summary>
        const string Rows = @"
            INSERT INTO Lists (Field_Name, Value, Descr, Misc) VALUES ('STATE', 'NY', 'New York', 'W2');
            INSERT INTO Memberships (Field_Name, Call, Value, Name) VALUES ('FISTS', 'K1ABC', '1234', 'Al'), ('SKCC', 'K1ABC', '567T', 'Al');
            INSERT INTO LOGFIELDS (Field_Name, Field_Type, Descr) VALUES ('STATE', 'C', 'US state');
            INSERT INTO Radiomem (Category, Channel, Freq, Mode, Comment) VALUES ('MEM', 1, 14.074, 'USB', 'FT8 calling'), ('MEM', 2, 7.03, 'CW', 'QRP');";

        [Fact]
        public void LooksUpListsMembershipsLogFieldsAndRadioMemories()
        {
            using (var db = new TempLogDatabase(Rows))
            {
                var g = new GetRecord { LogDataDataSource = db.Path, DataDataSource = db.Path };
                // Spaces around both arguments and their case are ignored.
                Assert.Equal("New York", g.Lists(" state", " ny ").Descr);
                Assert.Equal("NY", g.ListsByMisc("State", "w2").Value);
                Assert.Equal("1234", g.Memberships("fists", "k1abc").Value);
                // All memberships for the call, whatever their Field_Name.
                Assert.Equal(2, g.MembershipsAllByCall("K1ABC").Length);
                Assert.Equal("US state", g.LogFields("state").Descr);
                Assert.Equal("QRP", g.RadiomemByChannel("mem", 2).Comment);
                Assert.Equal(1, g.RadiomemByFreq("MEM", 14.074M).Channel);
                Assert.Equal(14.074M, g.RadiomemByComment("MEM", "ft8 calling").Freq);
            }
        }

        [Fact]
        public void NoMatchGivesTheBlankRecord()
        {
            using (var db = new TempLogDatabase(Rows))
            {
                var g = new GetRecord { LogDataDataSource = db.Path, DataDataSource = db.Path };
                Assert.Equal("", g.Lists("STATE", "TX").Field_Name);
                Assert.Equal("", g.ListsByMisc("STATE", "W6").Descr);
                Assert.Equal("", g.Memberships("FISTS", "K9ZZ").Name);
                Assert.Empty(g.MembershipsAllByCall("K9ZZ"));
                Assert.Equal("", g.LogFields("NOPE").Field_Name);
                // A blank radio memory has Freq 0.1, not 0; blank text fields are "", and a call
                // with no memberships gives an empty array.
                Assert.Equal(0.1M, g.RadiomemByChannel("MEM", 9).Freq);
                Assert.Equal(0.1M, g.RadiomemByFreq("VFO", 14.074M).Freq);
                Assert.Equal(0.1M, g.RadiomemByComment("MEM", "none").Freq);
            }
        }

        [Fact]
        public void ValuesQuotedForVfpAreReadAsStrings()
        {
            // Adds values that need quoting: SQL '' puts a single quote into A"B'C, which holds
            // both quote kinds.
            using (var db = new TempLogDatabase(Rows + @"INSERT INTO Lists (Field_Name, Value, Descr) VALUES ('COMMENT', 'HELLO', 'a'), ('NOTE', 'A""B''C', 'b');"))
            {
                var g = new GetRecord { LogDataDataSource = db.Path, DataDataSource = db.Path };
                Assert.Equal("a", g.Lists("comment", "hello").Descr);   // "COMMENT" also names a column
                Assert.Equal("b", g.Lists("note", "a\"b'c").Descr);     // quoted [A"B'C]
            }
        }

        [Fact]
        public void LogDataSourceWithNoDatabaseGivesTheMessage()
        {
            using (var db = new TempLogDatabase(Rows))
            {
                var g = new GetRecord { LogDataDataSource = db.Folder, DataDataSource = db.Path };
                // Lists reads LogDataDataSource, so pointing it at a folder fails with the SQLite
                // open message.
                Assert.Contains("unable to open database file", Assert.Throws<Exception>(() => g.Lists("STATE", "NY")).Message);
                Assert.Equal("1234", g.Memberships("FISTS", "K1ABC").Value);   // memberships come from DataDataSource
            }
        }

        [Fact]
        public void SourceDescriptionsFollowTheSourceNumbers()
        {
            var log = new Enums().Log;
            Assert.Equal("LogForm", log.GetSourceDescription(log.Source.LogForm));
            Assert.Equal("ClubLogUpload", log.GetSourceDescription(log.Source.ClubLogUpload));
            // Numbers that match no Source value give "".
            Assert.Equal("", log.GetSourceDescription(0));
            Assert.Equal("", log.GetSourceDescription(9));
        }
    }
}
