/*
 * Finds the bounding box of all monitors' work areas and moves windows relative to the monitor
 * that holds another window. Each placement method looks up the reference window by handle among
 * process main windows. It then takes that window's monitor from a fresh monitor list and
 * repositions the target window. SetWindowPos is called with no-size, no-z-order and no-activate
 * flags, so only the window's position changes.
 */
using System;
using System.Linq;
using Xcalibur.NativeMethods.Extensions.Monitors;
using Xcalibur.NativeMethods.Extensions.Windows;
using Xcalibur.NativeMethods.Monitors;
using Xcalibur.NativeMethods.Windows;

namespace LANNONOR.MultiMonitorManager
{
	public class MultiManagerMonitor
	{
		/// <summary>
		/// Holds edges in screen coordinates, with width and height derived from them; for example,
		/// left -1920 and right 0 give a width of 1920.
		/// </summary>
		public class RECTClass
		{
			public int left { get; set; }
			public int top { get; set; }
			public int right { get; set; }
			public int bottom { get; set; }
			public int width => right - left;
			public int height => bottom- top;
		}
		/// <summary>
		/// Builds Desktop from the smallest work top and left and the largest work bottom and right
		/// over all monitors. For example, work areas (0,0,1920,1040) and (1920,0,3840,1080) give a
		/// Desktop of (0,0,3840,1080). With no monitors, the bounds stay null and reading .Value
		/// throws InvalidOperationException.
		/// </summary>
		public MultiManagerMonitor()
		{
			Monitors = MonitorHelper.GetMonitors();
			// Null means no monitor has been seen yet, so the first monitor seeds each bound.
			int? minTop = null, maxBottom = null, minLeft = null, maxRight = null;
			foreach (var monitor in Monitors)
			{
				if(minTop == null)
                {
					minTop = monitor.MonitorInfo.work.top;
                }
				else
                {
					if(monitor.MonitorInfo.work.top < minTop)
                    {
						minTop = monitor.MonitorInfo.work.top;
					}
                }
				if (maxBottom == null)
                {
					maxBottom = monitor.MonitorInfo.work.bottom;
                }
				else
                {
					if (monitor.MonitorInfo.work.bottom > maxBottom)
                    {
						maxBottom = monitor.MonitorInfo.work.bottom;
					}
				}
				if(minLeft == null)
                {
					minLeft = monitor.MonitorInfo.work.left;
                }
				else
                {
					if (monitor.MonitorInfo.work.left < minLeft)
                    {
						minLeft = monitor.MonitorInfo.work.left;
					}
                }
				if(maxRight == null)
                {
					maxRight = monitor.MonitorInfo.work.right;
                }
				else
                {
					if(monitor.MonitorInfo.work.right > maxRight)
                    {
						maxRight = monitor.MonitorInfo.work.right;
                    }
                }
			}
			Desktop = new RECTClass() { top = minTop.Value , bottom = maxBottom.Value, left = minLeft.Value, right= maxRight.Value };
		}
		public RECTClass Desktop { get; set; }
		public MonitorInfoWithHandle[] Monitors { get; set; }

		public IMainWindowProcess GetWindowInfo(int hwnd)
		{
			// Returns null when no main window has this handle, and throws when several do. The
			// callers below then leave the windows where they are.
			return MainWindowProcessHelper.GetMainWindowProcesses().SingleOrDefault(x => x.MainWindowHandle == (IntPtr)hwnd);
		}


		public void CenterWindowInMonitor(int Window1Hwnd, int Window2hwnd)
		{
			// window1 is the window to center in
			// window2 is the window to center into
			MultiManagerMonitor w = new MultiManagerMonitor();
			IMainWindowProcess w1 = w.GetWindowInfo(Window1Hwnd);
			if (w1 == null)
				return;
			// First throws if no monitor in the list has the handle reported for the window.
			MONITORINFO monitorInfo = MonitorHelper.GetMonitors().Where(x => x.MonitorHandle == w1.MonitorHandle).First().MonitorInfo;
			MonitorHelper.ClipOrCenterWindowToMonitor((IntPtr)Window2hwnd, monitorInfo, 1u);
		}
		public void TopLeftWindowInMonitor(int Window1Hwnd, int Window2hwnd, int Offset = 0)
		{
			MultiManagerMonitor mm = new MultiManagerMonitor();
			IMainWindowProcess w1 = mm.GetWindowInfo(Window1Hwnd);
			if (w1 == null)
				return;
			MONITORINFO monitorInfo = MonitorHelper.GetMonitors().Where(x => x.MonitorHandle == w1.MonitorHandle).First().MonitorInfo;
			// Position is the work-area origin plus Offset on both axes; for example, a work left
			// of 1920, a top of 0 and an Offset of 10 give (1930,10).
			WindowHelper.SetWindowPos(new IntPtr(Window2hwnd), WindowZOrder.HWND_TOP, monitorInfo.work.left + Offset, monitorInfo.work.top + Offset, 0, 0, WindowsPosition.SWP_NOSIZE | WindowsPosition.SWP_NOZORDER | WindowsPosition.SWP_NOACTIVATE);
		}
		public void BottomRightWindowInMonitor(int Window1Hwnd, int Window2Hwnd, int Offset = 0)
		{
			MultiManagerMonitor mm = new MultiManagerMonitor();
			IMainWindowProcess w1 = mm.GetWindowInfo(Window1Hwnd);
			IMainWindowProcess w2 = mm.GetWindowInfo(Window2Hwnd);
			// Both windows must be found, because the second window's rectangle supplies the size
			// used to align its bottom-right corner.
			if (w1 == null || w2 == null)
				return;
			MONITORINFO monitorInfo = MonitorHelper.GetMonitors().Where(x => x.MonitorHandle == w1.MonitorHandle).First().MonitorInfo;
			// For example, a work area of (0,0) with size 1920x1040 and an 800x600 window with
			// Offset 0 give a position of x=1120, y=440.
			WindowHelper.SetWindowPos(new IntPtr(Window2Hwnd), WindowZOrder.HWND_TOP, (monitorInfo.work.left + monitorInfo.work.width) - w2.WindowRect.width - Offset, (monitorInfo.work.top + monitorInfo.work.height) - w2.WindowRect.height - Offset, 0, 0, WindowsPosition.SWP_NOSIZE | WindowsPosition.SWP_NOZORDER | WindowsPosition.SWP_NOACTIVATE);
		}
		public void XYWindowInMonitor(int Window1Hwnd, int Window2hwnd, int Left, int Top)
		{
			MultiManagerMonitor mm = new MultiManagerMonitor();
			IMainWindowProcess w1 = mm.GetWindowInfo(Window1Hwnd);
			if (w1 == null)
				return;
			MONITORINFO monitorInfo = MonitorHelper.GetMonitors().Where(x => x.MonitorHandle == w1.MonitorHandle).First().MonitorInfo;
			// Left and Top are offsets from the work area's top-left corner, not screen
			// coordinates.
			WindowHelper.SetWindowPos(new IntPtr(Window2hwnd), WindowZOrder.HWND_TOP, monitorInfo.work.left + Left, monitorInfo.work.top + Top, 0, 0, WindowsPosition.SWP_NOSIZE | WindowsPosition.SWP_NOZORDER | WindowsPosition.SWP_NOACTIVATE);
		}
		/// <summary>
		///  Bottom title bar 25 height, all visible 175 width min, right 75 visible min.
		/// </summary>
		public bool InsureWindowTitleBarIsVisible(int wh)
		{
			IMainWindowProcess w1 = GetWindowInfo(wh);
			if (w1 == null || !w1.IsWindowRectValid)
			{
				return false;
			}
			bool moved = false;
			MONITORINFO monitorInfo = MonitorHelper.GetMonitors().Where(x => x.MonitorHandle == w1.MonitorHandle).First().MonitorInfo;
			// Moves a window whose top is above the work area down to the work top, keeping its
			// left edge.
			if (w1.WindowRect.top - monitorInfo.work.top < 0)
			{
				WindowHelper.SetWindowPos(new IntPtr(wh), WindowZOrder.HWND_TOP, w1.WindowRect.left, monitorInfo.work.top, 0, 0, WindowsPosition.SWP_NOSIZE | WindowsPosition.SWP_NOZORDER | WindowsPosition.SWP_NOACTIVATE);
				// Reads the rectangle again so the following checks see the new position.
				w1 = GetWindowInfo(wh);
				moved = true;
			}
			// For example, a work bottom of 1040 with a window top of 1030 leaves 10 < 25, so the
			// top moves to 1015.
			if (monitorInfo.work.bottom - w1.WindowRect.top < 25)
			{
				WindowHelper.SetWindowPos(new IntPtr(wh), WindowZOrder.HWND_TOP, w1.WindowRect.left, (monitorInfo.work.bottom - 25), 0, 0, WindowsPosition.SWP_NOSIZE | WindowsPosition.SWP_NOZORDER | WindowsPosition.SWP_NOACTIVATE);
				w1 = GetWindowInfo(wh);
				moved = true;
			}
			if (w1.WindowRect.right - monitorInfo.work.left < 175)
			{
				// Sets left so the right edge lands 175 past the work left; for example, a width
				// of 800 and a work left of 0 give left -625.
				WindowHelper.SetWindowPos(new IntPtr(wh), WindowZOrder.HWND_TOP, monitorInfo.work.left - w1.WindowRect.width + 175, w1.WindowRect.top, 0, 0, WindowsPosition.SWP_NOSIZE | WindowsPosition.SWP_NOZORDER | WindowsPosition.SWP_NOACTIVATE);
				w1 = GetWindowInfo(wh);
				moved = true;
			}
			if (monitorInfo.work.right - w1.WindowRect.left < 75)
			{
				// Keeps the left edge at least 75 inside the work area's right edge.
				WindowHelper.SetWindowPos(new IntPtr(wh), WindowZOrder.HWND_TOP, (monitorInfo.work.right - 75), w1.WindowRect.top, 0, 0, WindowsPosition.SWP_NOSIZE | WindowsPosition.SWP_NOZORDER | WindowsPosition.SWP_NOACTIVATE);
				w1 = GetWindowInfo(wh);
				moved = true;
			}
			// True when any of the four checks moved the window.
			return moved;
		}
	}
}
