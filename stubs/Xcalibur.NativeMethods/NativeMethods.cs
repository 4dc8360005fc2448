// Stands in for the Xcalibur.NativeMethods library (monitor and window helpers over user32),
// which is not served. Only the members that 005 MultiManagerMonitor calls: the monitors come
// from WinForms' Screen, the main windows are the open top-level forms of this process, and
// windows are moved through their forms.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Xcalibur.NativeMethods.Monitors;
using Xcalibur.NativeMethods.Windows;

namespace Xcalibur.NativeMethods.Windows
{
    public struct RECT
    {
        public int left, top, right, bottom;
        public int width => right - left;
        public int height => bottom - top;
        internal static RECT From(Rectangle r) => new RECT { left = r.Left, top = r.Top, right = r.Right, bottom = r.Bottom };
    }

    public enum WindowZOrder { HWND_TOP = 0 }

    [Flags]
    public enum WindowsPosition : uint { SWP_NOSIZE = 0x1, SWP_NOZORDER = 0x4, SWP_NOACTIVATE = 0x10 }

    public interface IMainWindowProcess
    {
        IntPtr MainWindowHandle { get; }
        IntPtr MonitorHandle { get; }
        RECT WindowRect { get; }
        bool IsWindowRectValid { get; }
    }
}

namespace Xcalibur.NativeMethods.Monitors
{
    public struct MONITORINFO
    {
        public RECT monitor, work;
    }

    public class MonitorInfoWithHandle
    {
        public IntPtr MonitorHandle { get; set; }
        public MONITORINFO MonitorInfo { get; set; }
    }
}

namespace Xcalibur.NativeMethods.Extensions.Monitors
{
    public static class MonitorHelper
    {
        const uint MONITOR_CENTER = 0x1, MONITOR_WORKAREA = 0x2;

        /// <summary>A monitor's handle is its position in Screen.AllScreens, counted from 1.</summary>
        internal static IntPtr HandleOf(Screen s)
        {
            return (IntPtr)(Array.FindIndex(Screen.AllScreens, x => x.DeviceName == s.DeviceName && x.Bounds == s.Bounds) + 1);
        }

        public static MonitorInfoWithHandle[] GetMonitors()
        {
            return Screen.AllScreens.Select(s => new MonitorInfoWithHandle
            {
                MonitorHandle = HandleOf(s),
                MonitorInfo = new MONITORINFO { monitor = RECT.From(s.Bounds), work = RECT.From(s.WorkingArea) }
            }).ToArray();
        }

        /// <summary>Centres the window in, or clips it to, the monitor's whole or working area.</summary>
        public static void ClipOrCenterWindowToMonitor(IntPtr hWnd, MONITORINFO mi, uint flags)
        {
            Rectangle w = Control.FromHandle(hWnd).Bounds;
            RECT rc = (flags & MONITOR_WORKAREA) != 0 ? mi.work : mi.monitor;
            int x, y;
            if ((flags & MONITOR_CENTER) != 0)
            {
                x = rc.left + (rc.width - w.Width) / 2;
                y = rc.top + (rc.height - w.Height) / 2;
            }
            else
            {
                x = Math.Max(rc.left, Math.Min(rc.right - w.Width, w.Left));
                y = Math.Max(rc.top, Math.Min(rc.bottom - w.Height, w.Top));
            }
            Extensions.Windows.WindowHelper.SetWindowPos(hWnd, WindowZOrder.HWND_TOP, x, y, 0, 0,
                WindowsPosition.SWP_NOSIZE | WindowsPosition.SWP_NOZORDER | WindowsPosition.SWP_NOACTIVATE);
        }
    }
}

namespace Xcalibur.NativeMethods.Extensions.Windows
{
    public static class MainWindowProcessHelper
    {
        class MainWindow : IMainWindowProcess
        {
            public IntPtr MainWindowHandle { get; set; }
            public IntPtr MonitorHandle { get; set; }
            public RECT WindowRect { get; set; }
            public bool IsWindowRectValid { get; set; }
        }

        /// <summary>The top-level forms open in this process, read as they are now; a minimized
        /// window's rect is not valid.</summary>
        public static IEnumerable<IMainWindowProcess> GetMainWindowProcesses()
        {
            return Application.OpenForms.Cast<Form>().Where(f => f.TopLevel && f.IsHandleCreated).Select(f => new MainWindow
            {
                MainWindowHandle = f.Handle,
                MonitorHandle = Extensions.Monitors.MonitorHelper.HandleOf(Screen.FromControl(f)),
                WindowRect = RECT.From(f.Bounds),
                IsWindowRectValid = f.WindowState != FormWindowState.Minimized
            }).ToList();
        }
    }

    public static class WindowHelper
    {
        /// <summary>Moves (and unless SWP_NOSIZE, sizes) the form with this handle.</summary>
        public static bool SetWindowPos(IntPtr hWnd, WindowZOrder hWndInsertAfter, int X, int Y, int cx, int cy, WindowsPosition uFlags)
        {
            Control c = Control.FromHandle(hWnd);
            if (c == null)
                return false;
            if ((uFlags & WindowsPosition.SWP_NOSIZE) != 0)
                c.Location = new Point(X, Y);
            else
                c.Bounds = new Rectangle(X, Y, cx, cy);
            return true;
        }
    }
}
