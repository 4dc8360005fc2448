/*
 * Drives the band map control through its form: spots go into a list kept in frequency order, with
 * a rig row that moves to the tuned frequency and colours the rows near it. Other tests reach the
 * form through the COM host on its own thread, click grid cells to send a frequency to the rig,
 * and save setup choices to BandMap.config for the next form to read.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using LANNONOR.LOGic.BandMap;
using BandMapForm = LANNONOR.LOGic.BandMap.MainForm;
using BandMapSetup = LANNONOR.LOGic.BandMap.ConfigForm;
using BandMapServer = LANNONOR.LOGic.BandMap.COMServer;
using spotRec = LANNONOR.LOGic.WorldMap.spotRec;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>
    /// BandMap.config is read and written in the working directory, so tests in this collection
    /// must not run at the same time.
    /// </summary>
    [Collection("CurrentDirectory")]
    public class BandMapTests
    {
        static BandMapForm Open()
        {
            // Removing the config makes each form start from default settings, including spot
            // retention.
            File.Delete("BandMap.config");
            var f = new BandMapForm();
            f.Show();
            return f;
        }

        static Spot S(string call, double freq, string mode = "CW", int secondsAgo = 10)
        {
            // Each spot is dated secondsAgo seconds before the current UTC time, which lets a test
            // make a spot older than the retention limit.
            return new Spot(new spotRec { Call = call, Freq = freq, Band = "20M", ActualMode = mode, time = DateTime.UtcNow.AddSeconds(-secondsAgo) });
        }

        static string Rows(BandMap bm)
        {
            // The rig row prints as "rig"; frequencies print through double formatting, so 14.010
            // shows as 14.01.
            return string.Join(" ", bm.spots.Select(s => s == bm.rigRecord ? "rig" : s.Call + "@" + s.Freq));
        }

        [Fact]
        public void SpotsKeepFrequencyOrderOneByKeyAndRetentionAndTunedWindowStyles()
        {
            using (BandMapForm f = Open())
            {
                BandMap bm = f.bandMap1;
                bm.addSpot(S("B", 14.030));
                bm.addSpot(S("A", 14.010));
                // A on SSB is expected to stay beside A on CW, so the mode is part of the key.
                bm.addSpot(S("A", 14.012, "SSB"));
                // C, spotted 700 s ago, is expected to be dropped as older than the default
                // retention.
                bm.addSpot(S("C", 14.020, secondsAgo: 700));
                // B on CW again replaces its row at 14.030 instead of adding a second one.
                bm.addSpot(S("B", 14.005));
                // Before any tune the rig row sits at the top.
                Assert.Equal("rig B@14.005 A@14.01 A@14.012", Rows(bm));

                // Tuning to 14.011 moves the rig row between 14.010 and 14.012.
                bm.tune(14.011);
                Assert.Equal("B@14.005 A@14.01 rig A@14.012", Rows(bm));
                // At 14.011, B at 14.005 (6 kHz away) gets the outer style, while both A rows (1
                // kHz away) get the inner style.
                Assert.Equal(new[] { bm.Tuner.outerCellStyle, bm.Tuner.innerCellStyle, bm.Tuner.rigCellStyle, bm.Tuner.innerCellStyle },
                    bm.dgv.Rows.Cast<DataGridViewRow>().Select(r => r.DefaultCellStyle).ToArray());
                bm.tune(14.050);
                // At 14.050 B is 45 kHz away and is expected to lose the outer style.
                Assert.NotEqual(bm.Tuner.outerCellStyle, bm.dgv.Rows[0].DefaultCellStyle);

                bm.suspend();
                bm.addSpot(S("D", 14.001));
                // While suspended, a new spot is held back: the list still has three spots plus
                // the rig row.
                Assert.Equal(4, bm.spots.Count);
                bm.resume();
                // Resume adds the held spot, and at 14.001 it becomes the first row.
                Assert.Equal("D@14.001", Rows(bm).Split(' ')[0]);

                // A click on a column header sorts the list in place and tells the grid to redraw it all.
                ListChangedType changed = ListChangedType.ItemAdded;
                bm.spots.ListChanged += (o, e) => changed = e.ListChangedType;
                bm.dgv.Sort(bm.dgv.Columns["colCall"], ListSortDirection.Descending);
                Assert.Equal(ListChangedType.Reset, changed);
            }
        }

        [Fact]
        public void HostAddSpotReachesTheListOnTheFormThread()
        {
            File.Delete("BandMap.config");
            var hostWindow = new Form();
            hostWindow.Show();
            var host = new BandMapServer();
            // The host runs the form on a thread of its own, so the spot list has to be read
            // through Invoke on that thread.
            host.RunForm(true);
            host.AddSpot(new spotRec { Call = "A", Freq = 7.01, Band = "40M", ActualMode = "CW" });
            host.Tune(7.0);
            int count = 0;
            host.FormRef.Invoke(new Action(() => count = host.FormRef.bandMap1.spots.Count));
            host.Dispose();
            // Two rows: spot A and the rig row that Tune adds.
            Assert.Equal(2, count);
            // Dispose ends the band map's thread, not the host's: the host's own window stays.
            Assert.False(hostWindow.IsDisposed);
            hostWindow.Dispose();
        }

        [Fact]
        public void ClickOnSpotTunesRigButNotOnRigRow()
        {
            using (BandMapForm f = Open())
            {
                BandMap bm = f.bandMap1;
                string rig = "";
                // SetRig passes frequency, transmit state and mode, and each call appends
                // frequency and mode to rig.
                bm.Callback.SetRig += (fr, tx, m) => rig += fr + " " + m;
                bm.addSpot(S("A", 14.010, "USB"));
                // OnCellClick is protected, so it is reached through reflection to act like a user
                // click.
                MethodInfo click = typeof(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic | BindingFlags.Instance);
                click.Invoke(bm.dgv, new object[] { new DataGridViewCellEventArgs(1, 0) });
                click.Invoke(bm.dgv, new object[] { new DataGridViewCellEventArgs(1, 1) });
                // Only one of the two clicks calls SetRig; the click on the rig row does nothing.
                Assert.Equal("14.01 USB", rig);
            }
        }

        [Fact]
        public void SetupRetentionAndAlwaysOnTopAreKept()
        {
            BandMapForm f = Open();
            using (var setup = new BandMapSetup { callingControl = f.bandMap1 })
            {
                setup.Show(f);
                ((NumericUpDown)setup.Controls.Find("spnRetention", true)[0]).Value = 5;
                ((CheckBox)setup.Controls.Find("chkTopMost", true)[0]).Checked = true;
                ((Button)setup.Controls.Find("btnOK", true)[0]).PerformClick();
                setup.Close();
            }
            f.Close();
            f.Dispose();
            using (var next = new BandMapForm())
            {
                next.Show();
                // The retention box is in minutes: 5 is stored as 5 × 60 = 300 seconds.
                Assert.Equal(300, next.bandMap1.MyConfig.SpotRetentionSeconds);
                Assert.True(next.TopMost);
                next.Close();
            }
        }
    }
}
