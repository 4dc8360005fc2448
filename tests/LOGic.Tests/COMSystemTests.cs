/*
 * Checks the COM-facing wrappers of System: folder lookup through a dynamic SpecialFolders object,
 * file and directory existence, file counts with an optional pattern and recursion, and moving a
 * window whose title bar is off every screen back onto the primary one.
 */
using System;
using System.Dynamic;
using System.IO;
using System.Windows.Forms;
using LANNONOR.UtilFunctions.COM.System.Windows.Forms;
using COMSys = LANNONOR.UtilFunctions.COM.System;
using Xunit;

namespace LOGic.Tests
{
    public class COMSystemTests
    {
        [Fact]
        public void FoldersFilesAndCounts()
        {
            var env = new COMSys.Environment();
            // SpecialFolders is dynamic, so its folder names are read as members at run time.
            dynamic sf = env.SpecialFolders;
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), env.GetFolderPath(sf.LocalApplicationData));

            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(Path.Combine(dir, "sub"));
            File.WriteAllText(Path.Combine(dir, "a.adi"), "");
            File.WriteAllText(Path.Combine(dir, "sub", "b.adi"), "");
            File.WriteAllText(Path.Combine(dir, "c.txt"), "");
            var d = new COMSys.IO.Directory();
            Assert.True(d.Exists(dir));
            Assert.True(new COMSys.IO.File().Exists(Path.Combine(dir, "c.txt")));
            // Without recursion only a.adi and c.txt in the top folder count; with "*.adi" and
            // recursion a.adi and sub/b.adi count.
            Assert.Equal(2, d.FileCount(dir));
            Assert.Equal(2, d.FileCount(dir, "*.adi", true));
            // A folder that does not exist gives null rather than zero.
            Assert.Null(d.FileCount(Path.Combine(dir, "none")));
            Directory.Delete(dir, true);
        }

        [Fact]
        public void TitleBarOffScreenIsMovedToPrimary()
        {
            dynamic vfp = new ExpandoObject();
            vfp.left = -5000; vfp.top = -5000; vfp.width = 400; vfp.height = 300;
            var s = new VfpScreen();
            // True means the window was moved.
            Assert.True(s.MakeSureTitleBarIsInScreen(ref vfp));
            var area = Screen.PrimaryScreen.WorkingArea;
            Assert.Equal(area.X + 5, (int)vfp.left);
            // The moved window sits 5 pixels inside the working area and is 10 pixels narrower
            // than it.
            Assert.Equal(area.Width - 10, (int)vfp.width);
            // Once the title bar is on screen a second call moves nothing and returns false.
            Assert.False(s.MakeSureTitleBarIsInScreen(ref vfp));
        }
    }
}
