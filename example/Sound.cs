using System;
using System.Diagnostics;
using System.Threading;
using LANNONOR.Sound;

namespace Example
{
    static partial class Program
    {
        /// <summary>sound FILE1.wav FILE2.wav...: plays the files with a 1 s silence after the first on
        /// the default device, taking commands from standard input while it plays (volume N, pan N,
        /// mute on|off, pause, resume, skip, dump, spacing MS, add FILE, silence MS, wait MS); at the
        /// end of the input it waits for the queue to finish. The stand-in writes what was played to
        /// the WAV file that DIRECTSOUND_WAV names.</summary>
        static void Cmd_sound(string[] a)
        {
            var clock = Stopwatch.StartNew();
            Action<string> ev = name => Console.WriteLine("{0,6} ms  {1}", clock.ElapsedMilliseconds, name);
            using (var q = new PlayQueue())
            {
                q.OnAdd += () => ev("OnAdd");
                q.OnQueueStart += () => ev("OnQueueStart");
                q.OnQueueDone += () => ev("OnQueueDone");
                q.OnFileStart += () => ev("OnFileStart");
                q.OnStartPlaying += () => ev("OnStartPlaying");
                q.OnStopPlaying += () => ev("OnStopPlaying");
                Console.WriteLine("HasSoundCapability: " + q.HasSoundCapability);
                foreach (PlayQueue.PlayDeviceInfo d in q.PlayDevices)
                    Console.WriteLine("device: {0} {{{1}}}", d.Description, d.DriverGUID);
                Console.WriteLine("Open(default): " + q.Open(0, ""));
                Console.WriteLine("Spacing: " + q.Spacing);
                for (int i = 0; i < a.Length; i++)
                {
                    Console.WriteLine("AddFile({0}): {1}", a[i], q.AddFile(a[i]));
                    if (i == 0)
                    {
                        q.AddSilence(1000 + q.Spacing);
                        Console.WriteLine("AddSilence({0})", 1000 + q.Spacing);
                    }
                }
                string line;
                while ((line = Console.ReadLine()) != null)
                {
                    string[] c = line.Trim().Split(new[] { ' ' }, 2);
                    string arg = c.Length > 1 ? c[1].Trim() : "";
                    switch (c[0].ToLowerInvariant())
                    {
                        case "volume": q.Volume = int.Parse(arg); break;
                        case "pan": q.Pan = int.Parse(arg); break;
                        case "mute": q.Mute = arg == "on"; break;
                        case "pause": q.Paused = true; break;
                        case "resume": q.Paused = false; break;
                        case "skip": q.Skip(); break;
                        case "dump": q.Dump(); break;
                        case "spacing": q.Spacing = int.Parse(arg); break;
                        case "add": Console.WriteLine("AddFile: " + q.AddFile(arg)); break;
                        case "silence": q.AddSilence(int.Parse(arg)); break;
                        case "wait": Thread.Sleep(int.Parse(arg)); break;
                        case "": continue;
                        default: Console.WriteLine("unknown command: " + line); continue;
                    }
                    Console.WriteLine("{0,6} ms  {1}: Volume={2} Pan={3} Mute={4} Paused={5} Playing={6} QueueCount={7}",
                        clock.ElapsedMilliseconds, line.Trim(), q.Volume, q.Pan, q.Mute, q.Paused, q.Playing, q.QueueCount);
                }
                var until = DateTime.Now.AddSeconds(60);
                while (q.Playing && DateTime.Now < until)
                    Thread.Sleep(50);
                Console.WriteLine("{0,6} ms  end: Playing={1} QueueCount={2}", clock.ElapsedMilliseconds, q.Playing, q.QueueCount);
            }
        }
    }
}
