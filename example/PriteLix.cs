/*
 * Hosts the PriteLix control on a form with a voice keyer PlayQueue and scripts it from standard
 * input. Cmd_pritelix seeds the INI file when it is absent and wires print handlers. In the form's
 * Shown handler it hands the queue to the control before init, then starts a background thread
 * running PriteLixUser. That thread handles wait and status itself and marshals every other
 * command to the form's thread, printing a PriteLixState snapshot after each. When input ends it
 * waits for playback and closes the form, so Application.Run returns, the queue is disposed and
 * the saved INI is printed.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using ComPortControls;
using LANNONOR.ComPort;
using LANNONOR.LOGic.PriteLix;

namespace Example
{
    static partial class Program
    {
        /// <summary>pritelix COMn FILE.wav [INIFILE]: the voice keyer control (008) on a host form
        /// with a 034 queue: SetLANNONORSoundPTTObj, then init. INIFILE (default pritelix.ini,
        /// section PriteLix) holds the control's settings; on a first run the host's default is PTT
        /// on COMn's DTR. Standard input stands in for the user: port N (row N of the port list),
        /// line none|DTR|RTS, volume N, play (FILE queued), status (the port status button, the
        /// dialog's rows, then it is closed), wait MS. Prints the control and the queue after each;
        /// at the end of the input, once the queue is done, the form closes (the settings saved).</summary>
        static void Cmd_pritelix(string[] a)
        {
            // GetFullPath fixes the INI as an absolute path resolved against the current
            // directory, so the control and the final read use the same file.
            string ini = Path.GetFullPath(a.Length > 2 ? a[2] : "pritelix.ini");
            // Only a missing file is seeded, so settings saved by an earlier run are read back as
            // they are; the seeded PortName comes from a[0].
            if (!File.Exists(ini))
                File.WriteAllText(ini, "[PriteLix]\nPortName=" + a[0] + "\nLine=1\n");
            Console.WriteLine("settings before: " + File.ReadAllText(ini).Replace("\n", " "));
            var queue = new LANNONOR.LOGic.Sound.PlayQueue();
            var form = new Form { Text = "host", Width = 340, Height = 360 };
            var ctl = new PriteLix { configFileName = ini, ConfigSection = "PriteLix", Left = 8, Top = 8 };
            form.Controls.Add(ctl);
            // Child controls are looked up by name inside the PriteLix control; a missing name
            // gives null, and a control of another type makes the cast throw InvalidCastException.
            var port = (PromptPort)ctl.Controls["PromptPort1"];
            var line = (PromptLine)ctl.Controls["PromptLine1"];
            port.SelectionChanged += (s, e) => Console.WriteLine("  PromptPort.SelectionChanged PortName=\"{0}\"", port.PortName);
            line.SelectionChanged += (s, e) => Console.WriteLine("  PromptLine.SelectionChanged Value={0}", line.Value);
            ctl.MoreChanged += () => Console.WriteLine("  MoreChanged: More={0} Height={1}", ctl.More, ctl.Height);
            queue.OnStartPlaying += () => Console.WriteLine("  OnStartPlaying: PTT={0}", queue.PTT);
            queue.OnStopPlaying += () => Console.WriteLine("  OnStopPlaying: PTT={0}", queue.PTT);
            form.Shown += (s, e) =>
            {
                // The queue is handed over before init runs, and both run in Shown, after the form
                // has been created and made visible.
                ctl.SetLANNONORSoundPTTObj(queue);
                ctl.init();
                for (int i = 0; i < port.Items.Count; i++)
                    Console.WriteLine("row {0}: \"{1}\" \"{2}\"", i, port.GetItem(i).Text, port.GetItem(i).SubItems[0].Text);
                Console.WriteLine("SetLANNONORSoundPTTObj, init: ErrorMsg=\"{0}\" tooltip=\"{1}\"", port.ErrorMsg.Replace("\n", " "), (port.ToolTip.TipText ?? "").Replace("\n", " "));
                Console.WriteLine("  [{0}]", PriteLixState(ctl, port, line, queue));
                // The script runs on a background thread so Application.Run keeps pumping
                // messages, and IsBackground lets the process end even if that thread is still
                // blocked in ReadLine.
                new Thread(() => PriteLixUser(form, ctl, port, line, queue, a[1])) { IsBackground = true }.Start();
            };
            // Blocks until the form closes; only then are the queue disposed and the settings
            // printed.
            Application.Run(form);
            queue.Dispose();
            Console.WriteLine("settings after: " + File.ReadAllText(ini).Replace(Environment.NewLine, " "));
        }

        /// <summary>
        /// Reads the slider and combo box nested inside the SoundControls1 child, so it must run on
        /// the form's thread: from Shown or inside form.Invoke.
        /// </summary>
        static string PriteLixState(PriteLix ctl, PromptPort port, PromptLine line, LANNONOR.LOGic.Sound.PlayQueue q)
        {
            var sc = (Control)ctl.Controls["SoundControls1"];
            return string.Format("port=\"{0}\" line={1} volume slider={2} device={3} | queue pttPort=\"{4}\" pttLine={5} PTT={6} Volume={7} Playing={8}",
                port.PortName, line.Value, ((TrackBar)sc.Controls["TrackBarVolume"]).Value, sc.Controls["comboboxDevice"].Text,
                q.pttPort, q.pttLine, q.PTT, q.Volume, q.Playing);
        }

        static void PriteLixUser(Form form, PriteLix ctl, PromptPort port, PromptLine line, LANNONOR.LOGic.Sound.PlayQueue q, string file)
        {
            // OnScroll is protected, so reflection reaches it; setting TrackBar.Value in code
            // raises ValueChanged but not Scroll.
            MethodInfo onScroll = typeof(TrackBar).GetMethod("OnScroll", BindingFlags.NonPublic | BindingFlags.Instance);
            string input;
            while ((input = Console.ReadLine()) != null)
            {
                // Splitting into at most two parts keeps everything after the first space as the
                // argument, e.g. 'volume 40' gives w[0] 'volume' and arg '40'.
                string[] w = input.Trim().Split(new[] { ' ' }, 2);
                string arg = w.Length > 1 ? w[1].Trim() : "";
                switch (w[0])
                {
                    case "wait": Thread.Sleep(int.Parse(arg)); continue;
                    case "status":
                        // BeginInvoke queues the click without waiting, so this thread can poll
                        // for the dialog while the click's handler still runs on the form's
                        // thread; Invoke would block here until that handler returned.
                        form.BeginInvoke((MethodInvoker)((Button)ctl.Controls["Button1"]).PerformClick);
                        PortUsersDisplayForm dialog = null;
                        // Tries up to 100 times, 50 ms apart, about 5 s in all; if no
                        // PortUsersDisplayForm opens, dialog stays null and the Invoke below
                        // throws NullReferenceException.
                        for (int i = 0; i < 100 && dialog == null; i++, Thread.Sleep(50))
                            form.Invoke((MethodInvoker)delegate { dialog = Application.OpenForms.OfType<PortUsersDisplayForm>().FirstOrDefault(); });
                        // Gives the dialog time to process its pending messages before its rows
                        // are read.
                        Thread.Sleep(300);
                        dialog.Invoke((MethodInvoker)delegate
                        {
                            Console.WriteLine("status: {0}", dialog.Text);
                            // Takes the dialog's first control as the ListView and prints each
                            // row's subitems joined by ' | '.
                            foreach (ListViewItem row in ((ListView)dialog.Controls[0]).Items)
                                Console.WriteLine("  {0}", string.Join(" | ", row.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(c => c.Text)));
                            dialog.Close();
                        });
                        continue;
                }
                // All other commands touch controls or the queue, so they run on the form's
                // thread.
                form.Invoke((MethodInvoker)delegate
                {
                    switch (w[0])
                    {
                        case "port": port.SelectedIndex = int.Parse(arg); break;
                        case "line": line.Value = (SerialLines)Enum.Parse(typeof(SerialLines), arg); break;
                        case "volume":
                            var tb = (TrackBar)((Control)ctl.Controls["SoundControls1"]).Controls["TrackBarVolume"];
                            tb.Value = int.Parse(arg);
                            // Raising Scroll after the new Value makes the control react as it
                            // would to a drag.
                            onScroll.Invoke(tb, new object[] { EventArgs.Empty });
                            break;
                        case "play": Console.WriteLine("AddFile: " + q.AddFile(file)); break;
                        // The return leaves only the delegate, skipping the state line; the read
                        // loop goes on.
                        default: Console.WriteLine("unknown: " + input); return;
                    }
                    Console.WriteLine("{0}: ErrorMsg=\"{1}\" [{2}]", input.Trim(), port.ErrorMsg.Replace("\n", " "), PriteLixState(ctl, port, line, q));
                });
            }
            // After the end of input, waits up to 1200 × 50 ms, about 60 s, for the queue to stop
            // playing.
            for (int i = 0; i < 1200 && q.Playing; i++)
                Thread.Sleep(50);
            Thread.Sleep(200);
            // Closing on the form's thread ends Application.Run in Cmd_pritelix.
            form.Invoke((MethodInvoker)delegate { Console.WriteLine("end: [{0}]", PriteLixState(ctl, port, line, q)); form.Close(); });
        }
    }
}
