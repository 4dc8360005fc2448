/*
 * Tests Userfields against a temporary log database whose LOGFIELDS rows give each field a type
 * (C, F, I, D, L) and flags. The raw text is name:value pairs ending in "|", and it may be loaded
 * in two strings that are joined first. Values are unpacked to typed values, then packed back into
 * RawUserfields1 and RawUserfields2, and RawUserfields equals those two joined.
 */
using System;
using System.Globalization;
using System.Threading;
using LANNONOR.LOGic.Userfields;
using Xunit;

namespace LOGic.Tests
{
    public class UserfieldsTests
    {
        /// <summary>
        /// QRP is disabled, STATE has User 0, and DIST has a Calcfldex expression. CLUB and STATE
        /// are upshifted, but a STATE value loaded as "ny" is kept as is.
        /// </summary>
        const string Fields = @"
            INSERT INTO LOGFIELDS (Field_Name, Field_Type, User, Upshift, Enabled) VALUES
                ('CLUB', 'C', 1, 1, 1), ('POWER', 'F', 1, 0, 1), ('SERIAL', 'I', 1, 0, 1), ('CHASED', 'D', 1, 0, 1), ('QRP', 'L', 1, 0, 0), ('STATE', 'C', 0, 1, 1);
            INSERT INTO LOGFIELDS (Field_Name, Field_Type, User, Calcfldex) VALUES ('DIST', 'I', 1, 'dist()');";

        [Fact]
        public void UnpacksTypesUpdatesRenamesAndPacksBack()
        {
            using (var db = new TempLogDatabase(Fields))
            {
                var u = new Userfields { DataSource = db.Path };
                // The CHASED pair is split across the two strings. "NOTE:at 12:30" shows that only
                // the first colon separates name from value, and that an undefined name is kept as
                // text.
                u.LoadUserfields("CLUB:fists|POWER:5.50|SERIAL:0012|CHA", "SED:20240131|QRP:Y|NOTE:at 12:30|");
                Assert.Equal("FISTS", u.GetField("club").Value);
                // Typed parsing works as follows: "5.50" becomes the double 5.5, "0012" becomes
                // 12, and CHASED reads as yyyyMMdd.
                Assert.Equal(5.5, u.GetField("POWER").Value);
                Assert.Equal(12, u.GetField("SERIAL").Value);
                Assert.Equal(new DateTime(2024, 1, 31), u.GetField("CHASED").Value);
                Assert.Equal(true, u.GetField("QRP").Value);
                Assert.False(u.GetField("QRP").Enabled);
                Assert.Equal("at 12:30", u.GetField("NOTE").Value);

                u.UpdateField("serial", "13");
                u.UpdateField("qrp", "N");
                Assert.True(u.RenameField("NOTE", "club2"));
                // Packing writes the parsed forms ("5.5", "13") and keeps NOTE's position under
                // the upshifted new name CLUB2. Once QRP is set to N, it no longer appears.
                Assert.Equal("CLUB:FISTS|POWER:5.5|SERIAL:13|CHASED:20240131|CLUB2:at 12:30|", u.RawUserfields1);
                Assert.Equal("", u.RawUserfields2);

                u.UpdateField("CLUB2", new string('x', 300));
                // The first part is capped at 254 characters; the rest of the long value goes into
                // RawUserfields2.
                Assert.Equal(254, u.RawUserfields1.Length);
                Assert.Equal(u.RawUserfields, u.RawUserfields1 + u.RawUserfields2);
            }
        }

        [Fact]
        public void KeepsUnparsedValuesAndDropsBlanks()
        {
            using (var db = new TempLogDatabase(Fields))
            {
                var u = new Userfields { DataSource = db.Path };
                Assert.Null(u.GetLOGicFieldInfo("STATE"));   // not a user field
                Assert.Null(u.GetLOGicFieldInfo("DIST"));    // calculated
                u.LoadUserfields("POWER:5|CHASED:20240131|STATE:ny|DIST:5|");
                // "abc" as a float and "2024-02-01" as a date are not taken, so the old values
                // stay. DIST, although calculated, is updated as text.
                u.UpdateField("POWER", "abc");
                u.UpdateField("CHASED", "2024-02-01");
                u.UpdateField("DIST", "7");
                Assert.Equal("POWER:5|CHASED:20240131|STATE:ny|DIST:7|", u.RawUserfields);
                // A blank value removes the field; GetField then returns an object whose Name is
                // null.
                u.UpdateField("STATE", " ");
                Assert.Null(u.GetField("STATE").Name);
                // Renaming fails when the new name is taken or the old one isn't there.
                Assert.False(u.RenameField("POWER", "DIST"));
                Assert.False(u.RenameField("NONE", "X"));
            }
        }

        [Fact]
        public void NamesMatchDefinitionsAndFieldsInAnyCase()
        {
            using (var db = new TempLogDatabase(Fields + "INSERT INTO LOGFIELDS (Field_Name, Field_Type, User, Upshift, Enabled) VALUES ('Award', 'C', 1, 1, 1);"))
            {
                var u = new Userfields { DataSource = db.Path };
                u.LoadUserfields("AWARD:was|POWER:5|");
                Assert.Equal("WAS", u.GetField("AWARD").Value);
                // The POWER lookup ignores case, so the existing value 5 is kept and false is
                // returned.
                Assert.False(u.UpdateFieldIfNotExist("power", "10"));
                Assert.Equal("AWARD:WAS|POWER:5|", u.RawUserfields);
            }
        }

        [Fact]
        public void DecimalsReadAndWriteTheSameInACommaCulture()
        {
            using (var db = new TempLogDatabase(Fields))
            {
                var u = new Userfields { DataSource = db.Path };
                CultureInfo culture = Thread.CurrentThread.CurrentCulture;
                // de-DE uses a comma as its decimal separator, yet parsing and packing must still
                // use the point. The finally block restores the thread's culture for other tests.
                Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
                try
                {
                    u.LoadUserfields("POWER:5.50|");
                    Assert.Equal(5.5, u.GetField("POWER").Value);
                    Assert.Equal("POWER:5.5|", u.RawUserfields);
                }
                finally { Thread.CurrentThread.CurrentCulture = culture; }
            }
        }

        [Fact]
        public void DuplicateFieldDefinitionOrNoDatabaseFailsTheDataSource()
        {
            using (var db = new TempLogDatabase(Fields + "INSERT INTO LOGFIELDS (Field_Name, Field_Type, User) VALUES ('CLUB', 'C', 1);"))
            {
                // Setting DataSource reads the definitions at once, so a second CLUB row throws.
                // So does a folder path, which cannot be opened as a database.
                Assert.Contains("Duplicate field name in LogFields table: CLUB", Assert.Throws<Exception>(() => new Userfields { DataSource = db.Path }).Message);
                Assert.Contains("unable to open database file", Assert.Throws<Exception>(() => new Userfields { DataSource = db.Folder }).Message);
            }
        }
    }
}
