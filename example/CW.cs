using System;
using System.Diagnostics;
using System.Threading;
using LANNONOR.ComPort;
using LANNONOR.LOGic;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// cw PORT "TEXT" [WPM [DTR|RTS [PTTPORT DTR|RTS]]]: a CWKeyboard keying PORT's line
        /// (default DTR) with PTT on PTTPORT's line (default PORT's other line), at WPM (default the
        /// keyboard's); Add(TEXT), then every event with its time until OnFinish.
        /// </summary>
        static void Cmd_cw(string[] a)
        {
            var keyLine = a.Length > 3 ? (SerialLines)Enum.Parse(typeof(SerialLines), a[3]) : SerialLines.DTR;
            string pttPort = a.Length > 5 ? a[4] : a[0];
            var pttLine = a.Length > 5 ? (SerialLines)Enum.Parse(typeof(SerialLines), a[5]) : keyLine == SerialLines.DTR ? SerialLines.RTS : SerialLines.DTR;
            var cw = new CWKeyboard();
            var clock = Stopwatch.StartNew();
            var finished = new ManualResetEvent(false);
            cw.OnStart += () => Console.WriteLine("{0,8:F1} ms OnStart", clock.Elapsed.TotalMilliseconds);
            cw.OnCharacterSending += () => Console.WriteLine("{0,8:F1} ms OnCharacterSending", clock.Elapsed.TotalMilliseconds);
            cw.OnSpeedChange += wpm => Console.WriteLine("{0,8:F1} ms OnSpeedChange {1}", clock.Elapsed.TotalMilliseconds, wpm);
            cw.OnFinish += () => { Console.WriteLine("{0,8:F1} ms OnFinish", clock.Elapsed.TotalMilliseconds); finished.Set(); };
            bool ok = cw.Setup(a[0], keyLine, pttPort, pttLine);
            Console.WriteLine("Setup -> {0} \"{1}\" keyPort={2} keyLine={3} pttPort={4} pttLine={5}", ok, cw.SetupErrorMessage, cw.keyPort, cw.keyLine, cw.pttPort, cw.pttLine);
            if (a.Length > 2) cw.WPM = double.Parse(a[2]);
            Console.WriteLine("WPM={0} dit={1} ticks of {2} Hz", cw.WPM, cw.Elements.DitLength, cw.Elements.BaseHz);
            clock.Restart();
            cw.Add(a[1]);
            finished.WaitOne(120000);
            cw.Dispose();
        }
    }
}
