/*
 * Shows a ManualToolTip balloon on a button of a visible host form. The tip is created against the
 * button, shown at an offset inside it and held for the requested seconds. It is then destroyed
 * before the form is disposed.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using LANNONOR.ToolTip;

namespace Example
{
    static partial class Program
    {
        /// <summary>tooltip TEXT [TITLE [SECONDS]]: a balloon tip created on a host window's button,
        /// shown at a point in it for SECONDS (default 0) and destroyed.</summary>
        static void Cmd_tooltip(string[] a)
        {
            using (var f = new Form { Text = "host", StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(100, 100, 300, 200) })
            {
                var button = new Button { Text = "button", Bounds = new Rectangle(20, 20, 120, 30) };
                f.Controls.Add(button);
                f.Show();
                // Lets the form process its pending messages after Show, before the tip is
                // attached to the button.
                Application.DoEvents();
                // Missing arguments fall back to the text 'tip' and the title 'title'.
                var tip = new ManualToolTip { TipText = a.Length > 0 ? a[0] : "tip", Title = a.Length > 1 ? a[1] : "title", Icon = ManualToolTip.ttIconType.TTIconInfo, PopupOnDemand = true };
                tip.CreateToolTip(button);
                Console.WriteLine("CreateToolTip: text={0} title={1} style={2}", tip.TipText, tip.Title, tip.Style);
                tip.Show(10, 10, button);
                Console.WriteLine("Show at 10,10 in the button");
                // Without SECONDS the sleep is 0 ms, so Destroy follows Show at once; the sleep
                // does not pump messages for the form.
                Thread.Sleep(a.Length > 2 ? int.Parse(a[2]) * 1000 : 0);
                tip.Destroy();
                Console.WriteLine("Destroy");
            }
        }
    }
}
