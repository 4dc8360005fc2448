using System;
using System.Diagnostics;
using System.Threading;
using LANNONOR.ComPort;

namespace Example
{
    static partial class Program
    {
        /// <summary>
        /// ptt COMn FILE.wav [DTR|RTS]: a voice keyer queue (034) with PTT on COMn's line (default
        /// DTR) plays FILE on the default device; prints each event with its time, then disposes
        /// the queue. The WSC stand-in's trace (WSC_TRACE) shows the line up while the clip plays.
        /// </summary>
        static void Cmd_ptt(string[] a)
        {
            var line = a.Length > 2 ? (SerialLines)Enum.Parse(typeof(SerialLines), a[2]) : SerialLines.DTR;
            var clock = Stopwatch.StartNew();
            Action<string> ev = name => Console.WriteLine("{0,6} ms  {1}", clock.ElapsedMilliseconds, name);
            var q = new LANNONOR.LOGic.Sound.PlayQueue();
            q.OnQueueStart += () => ev("OnQueueStart");
            q.OnStartPlaying += () => ev("OnStartPlaying");
            q.OnStopPlaying += () => ev("OnStopPlaying");
            q.OnQueueDone += () => ev("OnQueueDone");
            Console.WriteLine("Open(default): " + q.Open(0, ""));
            q.Setup(a[0], line);
            Console.WriteLine("Setup({0}, {1}): pttPort={2} pttLine={3} PTT={4}", a[0], line, q.pttPort, q.pttLine, q.PTT);
            Console.WriteLine("AddFile({0}): {1}", a[1], q.AddFile(a[1]));
            ev("PTT=" + q.PTT);
            var until = DateTime.Now.AddSeconds(60);
            while (q.Playing && DateTime.Now < until)
                Thread.Sleep(20);
            ev("end: Playing=" + q.Playing + " PTT=" + q.PTT);
            q.Dispose();
            ev("Dispose: pttPort=\"" + q.pttPort + "\" PTT=" + q.PTT);
        }
    }
}
