/*
 * Exercises PromptLine and PromptPort on a visible form. The optional line argument is assigned
 * first, then the port control is added, its list pumped and printed. Next PortName and each index
 * argument are set in order, echoing the resulting name, error text and tooltip. Both
 * SelectionChanged handlers print the new value, so event lines appear between the assignments
 * that trigger them.
 */
using System;
using System.Windows.Forms;
using ComPortControls;
using LANNONOR.ComPort;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// portcontrols [PORTNAME [none|DTR|RTS [INDEX...]]]: a form with PromptLine and
        /// PromptPort; restores the line and PORTNAME as saved choices, then picks each row INDEX
        /// of the port list as a user would, printing the list, the selections and the events.
        /// </summary>
        static void Cmd_portcontrols(string[] a)
        {
            var form = new Form { Text = "portcontrols", Width = 300, Height = 150 };
            form.Show();
            var line = new PromptLine { Left = 100, Top = 10 };
            form.Controls.Add(line);
            line.SelectionChanged += (s, e) => Console.WriteLine("  PromptLine.SelectionChanged Value={0}", line.Value);
            if (a.Length > 1)
            {
                // Enum.Parse without the ignoreCase flag is case-sensitive, so the argument must
                // be spelled exactly as a SerialLines member, e.g. DTR, not dtr.
                line.Value = (SerialLines)Enum.Parse(typeof(SerialLines), a[1]);
                Console.WriteLine("Value = {0} -> Value={1}", a[1], line.Value);
            }
            var port = new PromptPort { Left = 10, Top = 10, AssignErrorToolTip = true };
            form.Controls.Add(port);
            port.SelectionChanged += (s, e) => Console.WriteLine("  PromptPort.SelectionChanged PortName=\"{0}\"", port.PortName);
            // Lets pending window messages run before the port list is read and printed.
            Application.DoEvents();
            for (int i = 0; i < port.Items.Count; i++)
                Console.WriteLine("row {0}: \"{1}\" \"{2}\"", i, port.GetItem(i).Text, port.GetItem(i).SubItems[0].Text);
            if (a.Length > 0)
            {
                port.PortName = a[0];
                Console.WriteLine("PortName = {0} -> PortName=\"{1}\" ErrorMsg=\"{2}\" tooltip=\"{3}\"", a[0], port.PortName, port.ErrorMsg, port.ToolTip.TipText);
            }
            // Index arguments start at a[2], after PORTNAME and the line, and are applied in
            // order, so the last one decides the final selection.
            for (int n = 2; n < a.Length; n++)
            {
                port.SelectedIndex = int.Parse(a[n]);
                Console.WriteLine("SelectedIndex = {0} -> PortName=\"{1}\" ErrorMsg=\"{2}\" tooltip=\"{3}\"", a[n], port.PortName, port.ErrorMsg, port.ToolTip.TipText);
            }
            Application.DoEvents();
            Console.WriteLine("selections: port=\"{0}\" line={1}", port.PortName, line.Value);
            form.Close();
        }
    }
}
