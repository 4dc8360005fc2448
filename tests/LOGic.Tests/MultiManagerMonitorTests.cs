/*
 * Checks MultiManagerMonitor's window placement on real WinForms windows. Each call takes integer
 * handles of a reference window and a target window and moves the target within the working area
 * of the reference window's monitor. Open shows a form at exact bounds and pumps messages so that
 * position holds before any assertion. The tests compare locations with values computed from that
 * working area, and check that a child control's handle moves nothing.
 */
using System.Drawing;
using System.Windows.Forms;
using LANNONOR.MultiMonitorManager;
using Xunit;

namespace LOGic.Tests
{
    [Collection("WinForms")]
    public class MultiManagerMonitorTests
    {
        static Form Open(int x, int y, int w, int h)
        {
            // A manual start position makes the form keep the given bounds instead of taking a
            // default location.
            var f = new Form { StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(x, y, w, h) };
            f.Show();
            Application.DoEvents();
            return f;
        }

        [Fact]
        public void PlacesTheSecondWindowInTheFirstOnesMonitor()
        {
            using (var first = Open(40, 30, 500, 400))
            using (var second = Open(0, 0, 300, 200))
            {
                Rectangle work = Screen.FromControl(first).WorkingArea;
                int h1 = first.Handle.ToInt32(), h2 = second.Handle.ToInt32();
                var m = new MultiManagerMonitor();
                m.CenterWindowInMonitor(h1, h2);
                // Centering uses the integer half of the spare space: a 300 × 200 window in a 1920
                // × 1040 area lands at Left + 810, Top + 420.
                Assert.Equal(new Point(work.Left + (work.Width - 300) / 2, work.Top + (work.Height - 200) / 2), second.Location);
                // The third argument is a margin from the matching corner; BottomRight subtracts
                // both the window size and the margin from Right and Bottom.
                m.TopLeftWindowInMonitor(h1, h2, 12);
                Assert.Equal(new Point(work.Left + 12, work.Top + 12), second.Location);
                m.BottomRightWindowInMonitor(h1, h2, 12);
                Assert.Equal(new Point(work.Right - 300 - 12, work.Bottom - 200 - 12), second.Location);
                // XY offsets from the working area's top-left and keeps the window's size.
                m.XYWindowInMonitor(h1, h2, 70, 90);
                Assert.Equal(new Rectangle(work.Left + 70, work.Top + 90, 300, 200), second.Bounds);
            }
        }

        [Fact]
        public void TitleBarCheckMovesOnlyAWindowThatIsOffScreen()
        {
            using (var f = Open(100, 100, 300, 200))
            {
                Rectangle work = Screen.FromControl(f).WorkingArea;
                var m = new MultiManagerMonitor();
                // A window already fully on screen is not moved, and the call returns false.
                Assert.False(m.InsureWindowTitleBarIsVisible(f.Handle.ToInt32()));
                Assert.Equal(new Point(100, 100), f.Location);
                f.Location = new Point(work.Left - 600, work.Top - 100);
                Assert.True(m.InsureWindowTitleBarIsVisible(f.Handle.ToInt32()));
                // A window 600 px left of the area is pulled right until 175 px of its 300 px
                // width show, and its top moves to the area's top.
                Assert.Equal(new Point(work.Left - 300 + 175, work.Top), f.Location);
                f.Location = new Point(work.Right - 20, work.Bottom - 10);
                Assert.True(m.InsureWindowTitleBarIsVisible(f.Handle.ToInt32()));
                // Near the bottom-right corner it is moved so that 75 px of width and 25 px of
                // height lie inside.
                Assert.Equal(new Point(work.Right - 75, work.Bottom - 25), f.Location);
            }
        }

        [Fact]
        public void AHandleThatIsNoMainWindowLeavesTheWindowsAlone()
        {
            using (var f = Open(100, 100, 300, 200))
            {
                var b = new Button();
                f.Controls.Add(b);
                int hf = f.Handle.ToInt32(), hb = b.Handle.ToInt32();
                var m = new MultiManagerMonitor();
                // A button handle in either position makes every call a no-op, so the form stays
                // at 100,100.
                m.CenterWindowInMonitor(hb, hf);
                m.TopLeftWindowInMonitor(hb, hf);
                m.BottomRightWindowInMonitor(hf, hb);
                m.XYWindowInMonitor(hb, hf, 10, 10);
                Assert.False(m.InsureWindowTitleBarIsVisible(hb));
                Assert.Equal(new Point(100, 100), f.Location);
            }
        }
    }
}
