/*
 * Tests that WindowPlacement.GetAll reads a window's position, outer size and client size from its
 * native handle, passed as an int. The WinForms collection keeps these tests from running in
 * parallel with others in it.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using LANNONOR.Utils;
using Xunit;

namespace LOGic.Tests
{
    [Collection("WinForms")]
    public class WindowPlacementTests
    {
        [Fact]
        public void GetAllReadsThePlaceAndClientSizeOfAPlacedForm()
        {
            // A Manual start position makes the form take the given bounds.
            using (var f = new Form { StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(130, 70, 420, 310) })
            {
                f.Show();
                // Processes pending messages so the window is created and placed before it is
                // read.
                Application.DoEvents();
                var p = new WindowPlacement();
                p.GetAll(f.Handle.ToInt32());
                Assert.Equal(new Point(130, 70), new Point(p.Left, p.Top));
                Assert.Equal(f.ClientSize, new Size(p.ClientWidth, p.ClientHeight));
                // No window manager draws a frame under Xvfb, so the window is as big as its client area.
                Assert.InRange(p.Width, f.ClientSize.Width, f.Width);
                Assert.InRange(p.Height, f.ClientSize.Height, f.Height);
            }
        }

        [Fact]
        public void GetAllOfNoWindowThrows()
        {
            // A zero handle names no window, and reading it raises a Win32Exception.
            Assert.Throws<Win32Exception>(() => new WindowPlacement().GetAll(0));
        }
    }
}
