/*
 * Places a host form at the given bounds, shows it, and reads its placement back through
 * WindowPlacement.GetAll using the form's window handle.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using LANNONOR.Utils;

namespace Example
{
    static partial class Program
    {
        /// <summary>windowplacement [LEFT TOP WIDTH HEIGHT]: a host window placed there, read back by its handle.</summary>
        static void Cmd_windowplacement(string[] a)
        {
            // Fewer than four arguments fall back to 120, 80, 400, 300; arguments past the fourth
            // are ignored.
            int[] v = a.Length >= 4 ? a.Take(4).Select(int.Parse).ToArray() : new[] { 120, 80, 400, 300 };
            using (var f = new Form { Text = "host", StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(v[0], v[1], v[2], v[3]) })
            {
                f.Show();
                // Lets the shown window process pending messages before its placement is read.
                Application.DoEvents();
                var p = new WindowPlacement();
                // ToInt32 narrows the handle to 32 bits and throws OverflowException in a 64-bit
                // process if the value does not fit.
                p.GetAll(f.Handle.ToInt32());
                Console.WriteLine("Top={0} Left={1} Width={2} Height={3} ClientWidth={4} ClientHeight={5}",
                    p.Top, p.Left, p.Width, p.Height, p.ClientWidth, p.ClientHeight);
            }
        }
    }
}
