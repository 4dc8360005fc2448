/*
 * Plays clips through PlayQueue with its output written to the WAV file named by DIRECTSOUND_WAV,
 * then reads that file to find when and how loud each clip sounded. Clip builds 8000 Hz mono
 * 16-bit WAV data at one constant level. Runs splits the 44100 Hz stereo output into sounding
 * runs. The event handlers log event names and set done on OnQueueDone. The tests cover order,
 * spacing and silence, pause, skip and dump, a clip added from OnQueueDone, dumps racing the end
 * of a clip, and volume, pan and mute.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using LANNONOR.Sound;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>032's queue, heard through the DirectSound stand-in's WAV file (44100 Hz stereo):
    /// the clips are constant levels, so each sounding run in the file is one clip. The file's
    /// setting is the process's, so the classes that play sound run one at a time.</summary>
    [Collection("DirectSound")]
    public class PlayQueueTests
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so each test gets its own output file, log
        /// and done event.
        /// </summary>
        string wav = Path.GetTempFileName();
        List<string> events = new List<string>();
        ManualResetEventSlim done = new ManualResetEventSlim();

        PlayQueue Open()
        {
            Environment.SetEnvironmentVariable("DIRECTSOUND_WAV", wav);
            var q = new PlayQueue();
            Assert.True(q.Open(0, ""));
            q.OnAdd += () => Log("OnAdd");
            q.OnQueueStart += () => Log("OnQueueStart");
            q.OnFileStart += () => Log("OnFileStart");
            q.OnStartPlaying += () => Log("OnStartPlaying");
            q.OnStopPlaying += () => Log("OnStopPlaying");
            q.OnQueueDone += () => { Log("OnQueueDone"); done.Set(); };
            return q;
        }

        void Log(string e) { lock (events) events.Add(e); }

        /// <summary>
        /// Writes a 44-byte PCM header (format 1, one channel, 8000 Hz, 16000 bytes/s, block 2, 16
        /// bits), then 8 samples per ms, all at level × 32767: 200 ms gives 1600 samples and 3200
        /// data bytes.
        /// </summary>
        static byte[] Clip(double level, int ms)
        {
            int n = 8 * ms;
            var m = new MemoryStream();
            var w = new BinaryWriter(m);
            w.Write(Encoding.ASCII.GetBytes("RIFF")); w.Write(36 + 2 * n); w.Write(Encoding.ASCII.GetBytes("WAVEfmt ")); w.Write(16);
            w.Write((short)1); w.Write((short)1); w.Write(8000); w.Write(16000); w.Write((short)2); w.Write((short)16);
            w.Write(Encoding.ASCII.GetBytes("data")); w.Write(2 * n);
            for (int i = 0; i < n; i++) w.Write((short)(level * 32767));
            return m.ToArray();
        }

        static string ClipFile(double level, int ms)
        {
            string f = Path.GetTempFileName();
            File.WriteAllBytes(f, Clip(level, ms));
            return f;
        }

        /// <summary>Each sounding run: start and end (s), left level at its start and end, highest right level.</summary>
        List<double[]> Runs()
        {
            byte[] b = File.ReadAllBytes(wav);
            var runs = new List<double[]>();
            double[] run = null;
            // After the 44-byte header each frame is 4 bytes, left sample then right. The loop
            // stops once a frame's right sample would run past the end. Silent frames are skipped.
            // A sound more than 88 frames (2 ms) after the last one starts a new run. A run holds
            // start, end, left level at start, left level at end, and the highest right level.
            for (int i = 0, last = -1000; 47 + 4 * i < b.Length; i++)
            {
                double l = Math.Abs(BitConverter.ToInt16(b, 44 + 4 * i)) / 32767.0, r = Math.Abs(BitConverter.ToInt16(b, 46 + 4 * i)) / 32767.0;
                if (l == 0 && r == 0) continue;
                // last starts at -1000, so the first sounding frame always opens a run.
                if (i - last > 88) runs.Add(run = new double[] { i / 44100.0, 0, l, 0, 0 });
                run[1] = (i + 1) / 44100.0; run[3] = l; run[4] = Math.Max(run[4], r); last = i;
            }
            return runs;
        }

        [Fact]
        public void PlaysInOrderWithSpacingAndSilenceThenQueueDone()
        {
            using (var q = Open())
            {
                q.Spacing = 100;
                q.AddFile(ClipFile(0.2, 200));
                q.AddSilence(400);                   // 300 ms, the spacing taken off
                q.AddMemory(Clip(0.4, 200));
                q.AddFile(ClipFile(0.6, 200));
                Assert.True(done.Wait(10000));
                var r = Runs();
                Assert.Equal(new[] { 0.2, 0.4, 0.6 }, r.Select(x => Math.Round(x[2], 2)));
                // Between the first and second clips come 100 ms spacing, 300 ms silence and 100
                // ms spacing, 500 ms in all; only one spacing separates the second and third.
                Assert.InRange(r[1][0] - r[0][1], 0.48, 0.8);  // spacing, silence, spacing
                Assert.InRange(r[2][0] - r[1][1], 0.09, 0.3);
                // OnQueueStart follows the first clip's start, the three later Adds are logged
                // before their OnFileStart events, and OnStopPlaying precedes OnQueueDone.
                Assert.Equal("OnAdd OnFileStart OnStartPlaying OnQueueStart OnAdd OnAdd OnAdd OnFileStart OnFileStart OnFileStart OnStopPlaying OnQueueDone",
                    string.Join(" ", events));
            }
        }

        [Fact]
        public void PauseHoldsTheClipUntilResumed()
        {
            using (var q = Open())
            {
                q.AddFile(ClipFile(0.5, 400));
                Thread.Sleep(100);
                // Pausing 100 ms into a 400 ms clip stops the sound but keeps the clip queued and
                // Playing true. Resuming finishes it, so the file holds two runs adding up to 400
                // ms with the pause between them.
                q.Paused = true;
                Thread.Sleep(400);
                Assert.True(q.Playing);
                Assert.Equal(1, q.QueueCount);
                q.Paused = false;
                Assert.True(done.Wait(5000));
                Assert.Equal("OnAdd OnFileStart OnStartPlaying OnQueueStart OnStopPlaying OnStartPlaying OnStopPlaying OnQueueDone", string.Join(" ", events));
                var r = Runs();
                Assert.Equal(2, r.Count);
                Assert.InRange(r[1][0] - r[0][1], 0.35, 0.7);
                Assert.InRange(r[0][1] - r[0][0] + r[1][1] - r[1][0], 0.39, 0.41);
            }
        }

        [Fact]
        public void SkipGoesToTheNextClipAndDumpEndsTheQueueOnce()
        {
            using (var q = Open())
            {
                q.AddFile(ClipFile(0.2, 600));
                q.AddFile(ClipFile(0.4, 600));
                q.AddFile(ClipFile(0.6, 600));
                Thread.Sleep(150);
                // Skip ends the first clip about 150 ms in; the second plays until Dump, 350 ms
                // later.
                q.Skip();
                Thread.Sleep(350);
                int before = events.Count;
                q.Dump();
                Assert.False(q.Playing);
                Assert.Equal(0, q.QueueCount);
                Thread.Sleep(100);
                // Dump empties the queue at once and raises OnQueueDone before OnStopPlaying, each
                // once.
                Assert.Equal("OnQueueDone OnStopPlaying", string.Join(" ", events.Skip(before)));
                done.Reset();
                // After Dump a new Add starts a new queue, and this clip plays its full 200 ms.
                q.AddFile(ClipFile(0.6, 200));   // a new queue
                Assert.True(done.Wait(5000));
                var r = Runs();
                Assert.Equal(new[] { 0.2, 0.4, 0.6 }, r.Select(x => Math.Round(x[2], 2)));
                Assert.InRange(r[0][1] - r[0][0], 0.1, 0.35);
                Assert.InRange(r[1][1] - r[1][0], 0.05, 0.35);
                Assert.InRange(r[2][1] - r[2][0], 0.19, 0.21);
            }
        }

        [Fact]
        public void AClipAddedWhenTheQueueIsDoneStartsTheNextQueue()
        {
            string clip = ClipFile(0.5, 200);
            int n = 0;
            using (var q = Open())
            {
                // An Add from inside the first OnQueueDone starts a second queue, so two 200 ms
                // clips give 400 ms of sound.
                q.OnQueueDone += () => { if (++n == 1) q.AddFile(clip); };
                q.AddFile(clip);
                Assert.True(SpinWait.SpinUntil(() => n == 2, 5000));
                var r = Runs();
                Assert.InRange(r.Sum(x => x[1] - x[0]), 0.39, 0.41);
            }
        }

        [Fact]
        public void DumpWhileAClipPlaysLeavesTheEndThreadAlive()
        {
            string clip = ClipFile(0.3, 300);
            using (var q = Open())
                for (int i = 0; i < 300; i++)     // the end thread's wait races Dump's release
                {
                    q.AddFile(clip);
                    q.AddFile(clip);
                    Thread.Sleep(20);
                    q.Dump();
                }
            Thread.Sleep(100);                   // an exception there stops the test host
            // Every one of the 300 add-and-dump rounds must raise OnQueueDone exactly once.
            Assert.Equal(300, events.Count(e => e == "OnQueueDone"));
        }

        [Fact]
        public void VolumeAndPanMapToAttenuationOfEachClip()
        {
            using (var q = Open())
            {
                q.Volume = 50;                       // ln(1 + 50/58.2) -> 62 -> -38 dB
                q.Pan = -100;                        // right silent
                q.Mute = true;                       // muted and unmuted while idle
                q.Mute = false;
                q.AddFile(ClipFile(0.5, 300));
                q.AddFile(ClipFile(0.5, 200));       // loaded while the first plays
                Thread.Sleep(150);
                q.Volume = 100;
                Assert.True(done.Wait(5000));
                var r = Runs();
                Assert.Equal(2, r.Count);
                // -38 dB is a factor of 10^(-38/20) = 10^-1.9 ≈ 0.0126, so the first clip starts
                // near 0.5 × 0.0126. Setting Volume to 100 while it plays brings its end, and the
                // second clip, back to 0.5.
                Assert.InRange(r[0][2], 0.5 * Math.Pow(10, -1.9) * 0.98, 0.5 * Math.Pow(10, -1.9) * 1.02);
                Assert.Equal(0.5, r[0][3], 2);
                Assert.Equal(0.5, r[1][2], 2);
                // Pan -100 keeps the right channel at zero in both runs.
                Assert.Equal(0, r[0][4] + r[1][4]);
            }
        }
    }
}
