/*
 * Hosts SoundControls on a form bound to a PlayQueue and replays user gestures from standard input
 * on a background thread. Cmd_soundcontrols initialises the control in the form's Shown handler,
 * binds the queue, queues the file twice and starts UserInput. UserInput applies each line to the
 * named child controls on the form's thread through Invoke and prints State. When input ends and
 * playback stops, the form closes, Application.Run returns and the queue is disposed.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using LANNONOR.Sound;
using TorbeTo;

namespace Example
{
    static partial class Program
    {
        /// <summary>soundcontrols FILE.wav [INIFILE]: the sound controls on a host form, bound to a
        /// PlayQueue that plays FILE twice. Standard input stands in for the user: volume N, pan N
        /// (the sliders dragged), center, mute, pause, skip, stop, more, device N, add FILE, wait MS.
        /// At the end of the input, once the queue is done, the form closes and the control saves its
        /// settings in INIFILE (default soundcontrols.ini), section SoundControls; the next run reads
        /// them back.</summary>
        static void Cmd_soundcontrols(string[] a)
        {
            string ini = Path.GetFullPath(a.Length > 1 ? a[1] : "soundcontrols.ini");
            // A first run finds no file, so '(none)' is printed instead of its text.
            Console.WriteLine("settings before: " + (File.Exists(ini) ? File.ReadAllText(ini).Replace(Environment.NewLine, " ") : "(none)"));
            var queue = new PlayQueue();
            var form = new Form { Text = "host", Width = 360, Height = 300 };
            var ctl = new SoundControls { configFileName = ini, ConfigSection = "SoundControls", Left = 8, Top = 8 };
            form.Controls.Add(ctl);
            ctl.StatusChanged += s => Console.WriteLine("StatusChanged: {0}  [{1}]", s, State(ctl, queue));
            ctl.MoreChanged += () => Console.WriteLine("MoreChanged: More={0} Height={1}", ctl.More, ctl.Height);
            form.Shown += (s, e) =>
            {
                // Here init runs before the queue is bound, the reverse of the order used for
                // PriteLix.
                ctl.init();
                ctl.SetLANNONORSoundObj(queue);
                Console.WriteLine("init, SetLANNONORSoundObj: [{0}]", State(ctl, queue));
                // Queuing the file twice leaves a second entry, so skip has something to move on
                // to.
                queue.AddFile(a[0]);
                queue.AddFile(a[0]);
                // The gestures run on a background thread so Application.Run keeps pumping
                // messages, and IsBackground lets the process end while that thread waits in
                // ReadLine.
                new Thread(() => UserInput(form, ctl, queue)) { IsBackground = true }.Start();
            };
            Application.Run(form);
            queue.Dispose();
            // Read only after the form has closed, so it shows what the control wrote;
            // File.ReadAllText throws if the file was never written.
            Console.WriteLine("settings after: " + File.ReadAllText(ini).Replace(Environment.NewLine, " "));
        }

        /// <summary>
        /// Reads child controls by name and casts them, so it must run on the form's thread, as it
        /// does from event handlers and inside Invoke.
        /// </summary>
        static string State(SoundControls ctl, PlayQueue q)
        {
            Func<string, Control> c = name => ctl.Controls[name];
            return string.Format("volume slider={0} pan slider={1} device={2} stop={3} pause={4} skip={5} mute={6} | queue Volume={7} Pan={8} Mute={9} Paused={10} Playing={11} QueueCount={12}",
                ((TrackBar)c("TrackBarVolume")).Value, ((TrackBar)c("TrackBarPan")).Value, c("comboboxDevice").Text,
                c("btnDump").Enabled, c("btnPausePlay").Enabled, c("btnSkip").Enabled, ((CheckBox)c("chkMute")).Checked,
                q.Volume, q.Pan, q.Mute, q.Paused, q.Playing, q.QueueCount);
        }

        /// <summary>The user's part, one line a gesture, done on the form's thread.</summary>
        static void UserInput(Form form, SoundControls ctl, PlayQueue q)
        {
            // OnScroll is protected, so reflection reaches it; setting Value in code alone does
            // not raise Scroll.
            MethodInfo onScroll = typeof(TrackBar).GetMethod("OnScroll", BindingFlags.NonPublic | BindingFlags.Instance);
            string line;
            while ((line = Console.ReadLine()) != null)
            {
                string[] w = line.Trim().Split(new[] { ' ' }, 2);
                string arg = w.Length > 1 ? w[1].Trim() : "";
                // wait sleeps here, off the form's thread, so the form keeps processing messages
                // during the pause.
                if (w[0] == "wait")
                {
                    Thread.Sleep(int.Parse(arg));
                    continue;
                }
                form.Invoke((MethodInvoker)delegate
                {
                    Func<string, Control> c = name => ctl.Controls[name];
                    switch (w[0])
                    {
                        case "volume":
                        case "pan":
                            var tb = (TrackBar)c(w[0] == "volume" ? "TrackBarVolume" : "TrackBarPan");
                            tb.Value = int.Parse(arg);
                            // Raising Scroll after the new Value mimics a drag, so the control
                            // reacts as it would to the user.
                            onScroll.Invoke(tb, new object[] { EventArgs.Empty });
                            break;
                        case "center": ((Button)c("btnCenter")).PerformClick(); break;
                        // mute and more toggle their check box instead of setting it, so two
                        // 'mute' lines restore the starting state.
                        case "mute": ((CheckBox)c("chkMute")).Checked = !((CheckBox)c("chkMute")).Checked; break;
                        case "more": ((CheckBox)c("chkMoreLess")).Checked = !((CheckBox)c("chkMoreLess")).Checked; break;
                        case "pause": ((Button)c("btnPausePlay")).PerformClick(); break;
                        case "skip": ((Button)c("btnSkip")).PerformClick(); break;
                        case "stop": ((Button)c("btnDump")).PerformClick(); break;
                        // An index outside the combo box's items makes setting SelectedIndex throw
                        // ArgumentOutOfRangeException, and Invoke rethrows it on this thread.
                        case "device": ((ComboBox)c("comboboxDevice")).SelectedIndex = int.Parse(arg); break;
                        case "add": q.AddFile(arg); break;
                        // The return leaves only the delegate, skipping the state line; the read
                        // loop goes on.
                        default: Console.WriteLine("unknown: " + line); return;
                    }
                    Console.WriteLine("{0}: [{1}]", line.Trim(), State(ctl, q));
                });
            }
            // Waits up to 1200 × 50 ms, about 60 s, for the queue to stop playing.
            for (int i = 0; i < 1200 && q.Playing; i++)
                Thread.Sleep(50);
            Thread.Sleep(200);
            // Closing on the form's thread ends Application.Run, after which Cmd_soundcontrols
            // disposes the queue and prints the INI.
            form.Invoke((MethodInvoker)form.Close);
        }
    }
}
