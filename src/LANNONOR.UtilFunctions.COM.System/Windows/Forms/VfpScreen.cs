/*
 * Keeps a window object's title bar reachable. TitleBarIsInScreen reads left, top, width and
 * height from a dynamic object and tests them against each screen's working area. When no screen
 * passes, MakeSureTitleBarIsInScreen calls MoveAndSizeToPrimary, which fills the primary working
 * area with a 5-pixel margin.
 */
using System.Windows.Forms;

namespace LANNONOR.UtilFunctions.COM.System.Windows.Forms
{
    public class VfpScreen
    {
        public bool MakeSureTitleBarIsInScreen(ref dynamic _vfp)
        {
            // ret is true exactly when the window gets moved, and that is what the caller
            // receives.
            var ret = !TitleBarIsInScreen(ref _vfp);
            if (ret)
                MoveAndSizeToPrimary(ref _vfp);
            return ret;
        }

        public void MoveAndSizeToPrimary(ref dynamic _vfp)
        {
            var pScreen = Screen.PrimaryScreen.WorkingArea;
            _vfp.top = pScreen.Y + 5;
            _vfp.left = pScreen.X + 5;
            // Subtracting 10 leaves the 5-pixel margin on both sides.
            _vfp.height = pScreen.Height - 10;
            _vfp.width = pScreen.Width - 10;
        }

        public bool TitleBarIsInScreen(ref dynamic _vfp)
        {
            var window = new global::System.Drawing.Rectangle
            {
                X = _vfp.left,
                Y = _vfp.top,
                Width = _vfp.width,
                Height = _vfp.height
            };

            var Screens = Screen.AllScreens;
            foreach (Screen screen in Screens)
            {
                var WorkingArea = screen.WorkingArea;
                // For a working area at 0,0 sized 1920x1080 and a window 800 wide, top must be
                // between -10 and 1050 and left between -770 and 1890. That keeps at least 30
                // pixels of the top edge on that screen.
                if (window.Top + 10 >= WorkingArea.Y &&
                    window.Top <= WorkingArea.Y + WorkingArea.Height - 30 &&
                    window.Left <= WorkingArea.X + WorkingArea.Width - 30 &&
                    window.Left >= WorkingArea.X - window.Width + 30)
                {
                    return true;
                }
            }
            return false;
        }

    }
}
