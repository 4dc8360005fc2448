/*
 * Tests LANNONORConfig, a base class whose subclasses' public fields and properties are written as
 * key=value lines under a [section] of a file and read back. AllTypes has one member per supported
 * type, with defaults that show whether a key was read. The tests cover a round trip that leaves
 * other sections alone, missing keys and read-only mode, Copy keeping the file and section, and
 * WindowConfig restoring saved bounds for each form.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using LANNONOR.Config;
using Xunit;

namespace LOGic.Tests
{
    public class LANNONORConfigTests
    {
        /// <summary>
        /// Each default differs from the values the tests write; Named and Argb check that a named
        /// colour and an ARGB colour both survive.
        /// </summary>
        public class AllTypes : LANNONORConfig
        {
            public string S = "a";
            public bool B;
            public int I = 1;
            public double D = 1;
            public float F = 1;
            public decimal M = 1;
            public DateTime T;
            public Guid G;
            public Color Named = Color.Red;
            public Color Argb = Color.FromArgb(255, 1, 2, 3);
            public string P { get; set; }
            /// <summary>
            /// The section defaults to the class name, as the [AllTypes] file in the second test
            /// shows.
            /// </summary>
            public AllTypes(string file) { SetConfigurationFileName(file); }
        }

        static string TempFile()
        {
            return Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".config");
        }

        [Fact]
        public void EachTypeRoundTripsAndOtherSectionsStay()
        {
            string file = TempFile();
            // An [Other] section must survive writing [AllTypes] and stay readable.
            File.WriteAllLines(file, new[] { "[Other]", "I=7" });
            var c = new AllTypes(file)
            {
                S = "x=y", B = true, I = -5, D = 0.1, F = 1.1f, M = 2.5m,
                T = new DateTime(2024, 2, 29, 13, 14, 15, DateTimeKind.Utc), G = Guid.NewGuid(),
                Named = Color.SkyBlue, Argb = Color.FromArgb(30, 40, 50, 60), P = "prop"
            };
            c.WriteKeysToConfig();
            var r = new AllTypes(file);
            r.ReadKeysFromConfig();
            // Named is left out here and checked below by IsNamedColor and its name.
            Assert.Equal(new object[] { c.S, c.B, c.I, c.D, c.F, c.M, c.T, c.G, c.Argb, c.P },
                         new object[] { r.S, r.B, r.I, r.D, r.F, r.M, r.T, r.G, r.Argb, r.P });
            Assert.True(r.Named.IsNamedColor);
            Assert.Equal("SkyBlue", r.Named.Name);
            Assert.Contains("[Other]", File.ReadAllLines(file));
            var other = new AllTypes(file);
            other.SetConfigurationSection("Other");
            other.ReadKeysFromConfig();
            Assert.Equal(7, other.I);
            File.Delete(file);
        }

        [Fact]
        public void MissingKeyKeepsDefaultAndReadOnlyWritesNothing()
        {
            string file = TempFile();
            File.WriteAllLines(file, new[] { "[AllTypes]", "I=3" });
            var c = new AllTypes(file);
            c.ReadKeysFromConfig();
            Assert.Equal(3, c.I);
            Assert.Equal("a", c.S);
            Assert.Null(c.P);
            Assert.Equal(Color.Red, c.Named);
            c.SetReadOnly();
            c.I = 9;
            c.WriteKeysToConfig();
            Assert.Equal(new[] { "[AllTypes]", "I=3" }, File.ReadAllLines(file));
            File.Delete(file);
        }

        [Fact]
        public void CopyKeepsFileAndSection()
        {
            string file = TempFile();
            var c = new AllTypes(file) { I = 4 };
            c.SetConfigurationSection("S1");
            // The copy keeps the file and section S1 and its own I, so setting c.I to 5 afterwards
            // still writes 4.
            var copy = (AllTypes)c.Copy();
            c.I = 5;
            copy.WriteKeysToConfig();
            var r = new AllTypes(file);
            r.SetConfigurationSection("S1");
            r.ReadKeysFromConfig();
            Assert.Equal(4, r.I);
            File.Delete(file);
        }

        [Fact]
        public void WindowConfigRestoresSavedBoundsPerForm()
        {
            string file = TempFile();
            using (var f = new Form())
            using (var g = new ToolForm())
            {
                // Constructing a WindowConfig applies any saved bounds to the form; Save stores
                // the current ones.
                var w = new WindowConfig(file, f);
                f.Bounds = new Rectangle(10, 20, 300, 200);
                w.Save();
                g.Bounds = new Rectangle(50, 60, 400, 250);
                // Saving g, a different Form subclass, must not overwrite f's saved bounds.
                new WindowConfig(file, g).Save();
                f.Bounds = new Rectangle(0, 0, 150, 150);
                // Construction alone moves f back to the bounds saved for it.
                new WindowConfig(file, f);
                Assert.Equal(new Rectangle(10, 20, 300, 200), f.Bounds);
            }
            File.Delete(file);
        }

        class ToolForm : Form { }
    }
}
