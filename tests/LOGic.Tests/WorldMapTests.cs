/*
 * Tests the world map form. It covers the spot queue and its band filter, calls from a host object
 * to the form's own thread, the cylindrical map cache, the sun redraw, mouse distance and bearing
 * readouts with rig and rotor callbacks, and settings kept in WorldMap.config. The
 * CurrentDirectory collection keeps tests apart because they write files relative to the current
 * directory. Open deletes the config first so each form starts with defaults.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using LANNONOR.LOGic.WorldMap;
using Xunit;

namespace LOGic.Tests
{
    [Collection("CurrentDirectory")]
    public class WorldMapTests
    {
        static MainForm Open()
        {
            File.Delete("WorldMap.config");
            var f = new MainForm();
            f.Show();
            return f;
        }

        /// <summary>
        /// Each spot has a fixed frequency and mode. A spotter latitude of -999 leaves the spot
        /// with no spotter marker, as the queue test expects.
        /// </summary>
        static spotRec Spot(string call, string band, double spotByLat = 51)
        {
            return new spotRec { Call = call, Band = band, Freq = 14.025, ActualMode = "CW", Lat = 35, Lon = 139,
                SpotByCall = "G4X", SpotByLat = spotByLat, SpotByLon = 0, time = DateTime.UtcNow,
                Comment = "", Location = "JA", SpotByLocation = "G" };
        }

        /// <summary>
        /// Calls a protected mouse handler through reflection, which simulates the mouse without
        /// real input.
        /// </summary>
        static void Raise(Control c, string on, MouseButtons b, int x, int y)
        {
            typeof(Control).GetMethod(on, BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(c, new object[] { new MouseEventArgs(b, 1, x, y, 0) });
        }

        /// <summary>
        /// Returns the calls whose spot marker is visible, in the queue's enumeration order.
        /// </summary>
        static string[] Shown(MainForm f)
        {
            return f.spotQueue.Values.Where(s => s.spotRef.Visible).Select(s => s.Call).ToArray();
        }

        [Fact]
        public void SpotQueueShowsNewestMaxSpotsOfCurrentBandAndDropsOldestPast200()
        {
            using (MainForm f = Open())
            {
                f.myConfig.MaxSpots = 3;
                f.myConfig.ShowCurrentBandOnly = true;
                foreach (var s in new[] { Spot("A", "20M"), Spot("B", "40M"), Spot("C", "20M", -999), Spot("D", "20M") })
                    f.addSpot(s);
                f.CurrentBand = "20M";
                // With MaxSpots 3 and only the current band shown, the three 20M spots appear.
                // Spot C has no spotter marker, and B's spotter marker is hidden.
                Assert.Equal(new[] { "A", "C", "D" }, Shown(f));
                Assert.Null(f.spotQueue[2].spotByRef);
                Assert.False(f.spotQueue[1].spotByRef.Visible);
                f.CurrentBand = " ";
                // A blank band shows every band, still limited to the newest three: A is dropped
                // and B returns.
                Assert.Equal(new[] { "B", "C", "D" }, Shown(f));

                spot first = f.spotQueue[0].spotRef;
                // 4 + 196 makes exactly 200 spots, so the first marker is still on the map. The
                // 201st spot evicts key 0 and removes its control.
                for (int i = 0; i < 196; i++)
                    f.addSpot(Spot("X" + i, "20M"));
                Assert.True(f.picture1.Controls.Contains(first));
                f.addSpot(Spot("Y", "20M"));
                Assert.Equal(200, f.spotQueue.Count);
                Assert.False(f.spotQueue.ContainsKey(0));
                Assert.False(f.picture1.Controls.Contains(first));

                string rig = null;
                f.Callback.SetRig += (fr, tx, m) => rig = fr + " " + m;
                f.myConfig.SetRig = true;
                // With SetRig enabled, a left click on a spot raises SetRig with that spot's
                // frequency and mode.
                Raise(f.spotQueue[3].spotRef, "OnMouseUp", MouseButtons.Left, 1, 1);
                Assert.Equal("14.025 CW", rig);
            }
        }

        [Fact]
        public void HostCallsReachTheFormThread()
        {
            File.Delete("WorldMap.config");
            var hostWindow = new Form();
            hostWindow.Show();
            var host = new COMServer();
            // Called before RunForm, DrawPath must return without throwing. RunForm(true) starts
            // the map, and Invoke reads its state on the form's own thread.
            host.DrawPath(35, 139);
            host.RunForm(true);
            host.Draw(51.5, -0.1);
            host.AddSpot(Spot("A", "20M"));
            host.DrawPath(35, 139);
            int count = 0;
            double pathLat = 0;
            host.FormRef.Invoke(new Action(() => { count = host.FormRef.spotQueue.Count; pathLat = host.FormRef.Destination.Lat; }));
            host.Dispose();
            // After Dispose, DrawPath must still return without throwing.
            host.DrawPath(35, 139);
            Assert.Equal(1, count);
            Assert.Equal(35, pathLat);
            // Dispose ends the map's thread, not the host's: the host's own window stays.
            Assert.False(hostWindow.IsDisposed);
            hostWindow.Dispose();
            // A new form's config reads back the home latitude given to Draw.
            Assert.Equal(51.5, new MapConfig(new MainForm()).LatHere);
        }

        [Fact]
        public void CylindricalMapPutsThePolesAtLatitude90()
        {
            // Projection C selects the cylindrical map, whose rendering is cached in
            // tmp/MapCache.png.
            File.WriteAllText("WorldMap.config", "[MapConfig]\nProjection=C\n");
            string cache = Path.Combine("tmp", "MapCache.png");
            File.Delete(cache);
            var f = new MainForm();
            try
            {
                f.Show();
                using (var map = new Bitmap(cache))
                {
                    // 800 map units over 1280 px, origin 400,400: the north pole (lon 0, lat 90) is at 640,784.
                    Assert.Equal(Color.Red.ToArgb(), map.GetPixel(640, 784).ToArgb());
                    // The south pole, mirrored about the centre row 640.
                    Assert.Equal(Color.Red.ToArgb(), map.GetPixel(640, 496).ToArgb());
                }
            }
            finally
            {
                f.Dispose();
                File.Delete(cache);
                File.Delete("WorldMap.config");
            }
        }

        [Fact]
        public void SunTickReleasesTheMapItReplaces()
        {
            using (MainForm f = Open())
            {
                Bitmap shown = f.displayBuffer;
                // DrawSun swaps in a new buffer and disposes the old bitmap, so reading the old
                // one's Width throws ArgumentException.
                f.DrawSun(false);
                Assert.Same(f.displayBuffer, f.picture1.Image);
                Assert.Throws<ArgumentException>(() => shown.Width);
            }
        }

        [Fact]
        public void MouseShowsDistanceAndBearingFromHomeAndClickTurnsRotor()
        {
            using (MainForm f = Open())
            {
                PictureBox pic = f.picture1;
                Control dx = f.Controls["txtDX"], brg = f.Controls["txtBearing"];
                // The picture centre reads as home. 100 px to the right gives 90°, 100 px down
                // gives 180°, and the distance is truncated from pixels times milesPerScreenPixel,
                // or times 1.60933 more in km.
                int cx = pic.Width / 2, cy = pic.Height / 2;
                Raise(pic, "OnMouseMove", MouseButtons.None, cx + 100, cy);
                Assert.Equal("90°", brg.Text);
                Assert.Equal((int)(100 * f.milesPerScreenPixel) + " mi", dx.Text);
                f.myConfig.DXInKM = true;
                Raise(pic, "OnMouseMove", MouseButtons.None, cx, cy + 100);
                Assert.Equal("180°", brg.Text);
                Assert.Equal((int)(100 * f.milesPerScreenPixel * 1.60933) + " km", dx.Text);
                Raise(pic, "OnMouseMove", MouseButtons.None, pic.Width - 1, pic.Height - 1);
                Assert.Equal("180°", brg.Text);

                string rotor = "";
                f.Callback.SetRotor += d => rotor += "short " + d;
                f.Callback.SetRotorLong += d => rotor += " long " + d;
                // Clicks do nothing until SetRotor is on. Left raises SetRotor and right raises
                // SetRotorLong, both with the bearing from the last mouse move (180), not from the
                // click's own 0,0.
                Raise(pic, "OnMouseUp", MouseButtons.Left, 0, 0);
                Assert.Equal("", rotor);
                f.myConfig.SetRotor = true;
                Raise(pic, "OnMouseUp", MouseButtons.Left, 0, 0);
                Raise(pic, "OnMouseUp", MouseButtons.Right, 0, 0);
                Assert.Equal("short 180 long 180", rotor);
            }
        }

        [Fact]
        public void SetupOkKeepsSettingsInWorldMapConfigAndCancelRestoresThem()
        {
            // Changes in ConfigForm apply at once to the owner's myConfig, so 9 shows before
            // Cancel. Cancel restores the 7 that OK saved.
            MainForm f = Open();
            Func<ConfigForm, string, Control> find = (c, n) => c.Controls.Find(n, true)[0];
            using (var setup = new ConfigForm { Owner = f })
            {
                setup.Show();
                Assert.NotNull(find(setup, "grayLineFillColor").Controls.OfType<Panel>().Single().BackgroundImage);
                ((CheckBox)find(setup, "chkDXinKm")).Checked = true;
                ((NumericUpDown)find(setup, "maxSpots")).Value = 7;
                ((Button)find(setup, "btnOK")).PerformClick();
                setup.Close();
            }
            using (var setup = new ConfigForm { Owner = f })
            {
                setup.Show();
                ((NumericUpDown)find(setup, "maxSpots")).Value = 9;
                Assert.Equal(9, f.myConfig.MaxSpots);
                ((Button)find(setup, "btnCancel")).PerformClick();
                setup.Close();
            }
            Assert.Equal(7, f.myConfig.MaxSpots);
            f.Close();
            f.Dispose();

            // A fresh MainForm loads the settings that OK wrote to WorldMap.config.
            using (var next = new MainForm())
            {
                var kept = new MapConfig(next);
                Assert.True(kept.DXInKM);
                Assert.Equal(7, kept.MaxSpots);
            }
        }
    }
}
