/*
 * Shows two forms, then has MultiManagerMonitor place the second one four ways relative to the
 * monitor that holds the first, printing the second's bounds after each move. Finally it moves the
 * second form off screen and asks the manager to bring its title bar back into view. Windows are
 * passed as native handles converted to int.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using LANNONOR.MultiMonitorManager;

namespace Example
{
    static partial class Program
    {
        /// <summary>monitor [X Y OFFSET]: places a second host window in the first one's monitor
        /// (centred, top-left, bottom-right, at X,Y), then brings one with its title bar off screen back.</summary>
        static void Cmd_monitor(string[] a)
        {
            // X and Y are read only when at least two arguments are given, otherwise 200,150;
            // OFFSET needs a third argument and defaults to 10.
            int x = a.Length > 1 ? int.Parse(a[0]) : 200, y = a.Length > 1 ? int.Parse(a[1]) : 150, offset = a.Length > 2 ? int.Parse(a[2]) : 10;
            using (var first = new Form { Text = "first", StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(50, 40, 500, 400) })
            using (var second = new Form { Text = "second", StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(0, 0, 300, 200) })
            {
                first.Show();
                second.Show();
                // Pending messages are processed so that both windows are shown before their
                // handles are read.
                Application.DoEvents();
                int h1 = first.Handle.ToInt32(), h2 = second.Handle.ToInt32();
                var m = new MultiManagerMonitor();
                Console.WriteLine("desktop left={0} top={1} right={2} bottom={3}; monitors={4}", m.Desktop.left, m.Desktop.top, m.Desktop.right, m.Desktop.bottom, m.Monitors.Length);
                m.CenterWindowInMonitor(h1, h2);
                Console.WriteLine("centre: " + second.Bounds);
                m.TopLeftWindowInMonitor(h1, h2, offset);
                Console.WriteLine("top-left +" + offset + ": " + second.Bounds);
                m.BottomRightWindowInMonitor(h1, h2, offset);
                Console.WriteLine("bottom-right -" + offset + ": " + second.Bounds);
                m.XYWindowInMonitor(h1, h2, x, y);
                Console.WriteLine("at " + x + "," + y + ": " + second.Bounds);
                // Puts the 300 by 200 window's top edge 100 pixels above y 0 and its right edge
                // 300 pixels left of x 0.
                second.Location = new Point(-600, -100);
                Console.WriteLine("off screen: " + second.Bounds);
                Console.WriteLine("InsureWindowTitleBarIsVisible={0}: {1}", m.InsureWindowTitleBarIsVisible(h2), second.Bounds);
            }
        }
    }
}
