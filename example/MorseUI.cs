using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using LANNONOR.LOGic.Morse;
using LANNONORWindowsControls;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// morseui FILE SECTION [SPINNER=VALUE|wait:SECONDS ...]: a form with MorseUI reading its
        /// settings from FILE's SECTION (Init) and an Annunciator attached (SetMorseObj); each
        /// SPINNER=VALUE (spnWPM, spnPitch, spnWeight, spnFarnsworthPercent, spnFansworthWPM) is
        /// set as a user would, wait:SECONDS keeps the form shown; the Annunciator's values are
        /// printed after each, and FILE after the form is closed.
        /// </summary>
        static void Cmd_morseui(string[] a)
        {
            var form = new Form { Text = "morseui", Width = 320, Height = 320 };
            var ui = new MorseUI.MorseUI();
            ui.configFileName = a[0];
            ui.ConfigSection = a[1];
            form.Controls.Add(ui);
            form.Show();
            ui.Init();
            var annunciator = new Annunciator();
            ui.SetMorseObj(annunciator);
            PrintAnnunciator("SetMorseObj", annunciator);
            for (int n = 2; n < a.Length; n++)
            {
                if (a[n].StartsWith("wait:"))
                {
                    var watch = Stopwatch.StartNew();
                    while (watch.Elapsed.TotalSeconds < double.Parse(a[n].Substring(5))) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
                    continue;
                }
                string[] nv = a[n].Split('=');
                ((TrackBarSpinner)ui.Controls.Find(nv[0], true)[0]).Value = decimal.Parse(nv[1]);
                Application.DoEvents();
                PrintAnnunciator(a[n], annunciator);
            }
            form.Close();
            Application.DoEvents();
            Console.WriteLine("{0}:", a[0]);
            if (File.Exists(a[0])) Console.Write(File.ReadAllText(a[0]));
        }

        static void PrintAnnunciator(string after, Annunciator m)
        {
            Console.WriteLine("{0} -> WPM={1} Weight={2} Farnsworth={3} FarnsworthWPM={4} Frequency={5}",
                after, m.Elements.WPM, m.Elements.Weight, m.Elements.Farnsworth, m.Elements.FarnsworthWPM, m.Frequency);
        }
    }
}
