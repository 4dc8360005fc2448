/*
 * Drives CWKeyboard on Pty ports and reads back what it keyed from a trace file whose path each
 * run sets in WSC_TRACE. Each trace line holds a date, a time, a port, a line name and a level of
 * 0 or 1. Marks turns the DTR changes into mark and gap lengths, Morse turns those into dots,
 * dashes and separators, and Near compares lengths with a tolerance that lets waits run long.
 * Keyed combines these and retries a run up to three times. The other tests cover element timing,
 * the character table, setup failures, a buffer overrun, backspace, pause, tune and clearing the
 * buffer.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using LANNONOR.ComPort;
using LANNONOR.LOGic;
using LANNONOR.LOGic.Morse;
using Xunit;

namespace LOGic.Tests
{
    public class MorseTests
    {
        /// <summary>
        /// Path of the current trace file. It is static so the static helpers can read it, and
        /// NewTrace replaces it before each run.
        /// </summary>
        static string trace;

        public MorseTests()
        {
            NewTrace();
        }

        /// <summary>
        /// A unique file name per call means each run reads only its own line changes.
        /// </summary>
        static void NewTrace()
        {
            trace = Path.Combine(Path.GetTempPath(), "morse" + Guid.NewGuid().ToString("N") + ".trace");
            Environment.SetEnvironmentVariable("WSC_TRACE", trace);
        }

        [Theory]
        [InlineData(15, -20, 50, 43, 149, 64, 381, 494, 27)]   // characters at 22.5 WPM
        public void ElementLengths(double wpm, double weight, double farnsworth, long dit, long dah, long elem, long chr, long word, long half)
        {
            var e = new Elements { WPM = wpm, Weight = weight, Farnsworth = farnsworth, BaseHz = 1000 };
            e.MakeElements();
            Assert.Equal(new[] { dit, dah, elem, chr, word, half },
                new[] { e.DitLength, e.DahLength, e.InterElemLength, e.InterCharLength, e.InterWordLength, e.HalfDitLength });
            // FarnsworthWPM is turned back into a percentage increase: 45 WPM is 15 WPM plus 200
            // %, just as 50 % gave the 22.5 WPM of the data row.
            e.FarnsworthWPM = wpm * 3;
            Assert.Equal(200, e.Farnsworth, 9);
        }

        [Fact]
        public void CharacterPatterns()
        {
            // Lookup is by byte. Upper and lower case give the same pattern, elements are
            // separated by commas, and a space or a byte outside the table gives an empty string.
            var m = new MorseCharacterArray();
            Assert.Equal(new[] { ".,-", ".,-", "-,-,-,-,-", ".,.,-,-,.,.", "-,.,.,-,.", "", "" },
                "Aa0?/ \u00ff".Select(c => m[(byte)c]).ToArray());
        }

        // The key line's marks and gaps (ms) after the first mark, and the PTT line's changes.
        static List<double> Marks(string com, string line, out List<double> gaps)
        {
            // Splitting a trace line gives date, time, port, line and level; parsing date and time
            // together gives the instant of the change.
            var changes = File.ReadAllLines(trace).Select(l => l.Split(' ')).Where(f => f[2] == com && f[3] == line)
                .Select(f => Tuple.Create(DateTime.Parse(f[0] + " " + f[1]), f[4])).SkipWhile(c => c.Item2 == "0").ToList();
            var marks = new List<double>();
            gaps = new List<double>();
            // Each change lasts until the next one. A 1 opens a mark and a 0 a gap, so marks and
            // gaps alternate starting with a mark, and the final change has no end and is not
            // measured.
            for (int i = 0; i + 1 < changes.Count; i++)
                (changes[i].Item2 == "1" ? marks : gaps).Add((changes[i + 1].Item1 - changes[i].Item1).TotalMilliseconds);
            gaps.RemoveAt(gaps.Count - 1);   // Dispose drops the line again
            return marks;
        }

        /// <summary>
        /// Lengths are classified in multiples of the dit. A mark under two dits is a dot,
        /// otherwise a dash. A gap under two dits joins elements, one under five dits separates
        /// characters with a space, and a longer one separates words with " / ". With an 80 ms dit,
        /// a 240 ms gap gives a space and a 560 ms gap a slash. The last mark has no gap after it
        /// because Marks removed that one.
        /// </summary>
        static string Morse(List<double> marks, List<double> gaps, double dit)
        {
            string s = "";
            for (int i = 0; i < marks.Count; i++)
                s += (marks[i] < 2 * dit ? "." : "-") + (i == gaps.Count ? "" : gaps[i] < 2 * dit ? "" : gaps[i] < 5 * dit ? " " : " / ");
            return s;
        }

        // A busy machine can only make a wait longer.
        static void Near(double[] expected, List<double> actual)
        {
            // The window is 10 % less 3 ms below and 10 % plus 40 ms above: for 80 ms, anything
            // from 69 to 128 ms passes.
            Assert.Equal(expected.Length, actual.Count);
            for (int i = 0; i < expected.Length; i++)
                Assert.True(actual[i] > expected[i] * 0.9 - 3 && actual[i] < expected[i] * 1.1 + 40, string.Format("#{0}: {1} ms, not {2}", i, actual[i], expected[i]));
        }

        /// <summary>
        /// Logs start, each speed change and finish under a lock on events, and on finish pulses
        /// any thread blocked in Monitor.Wait. Setup keys on DTR and puts PTT on RTS of the same
        /// port.
        /// </summary>
        static CWKeyboard Keyer(string com, List<string> events)
        {
            var cw = new CWKeyboard();
            cw.OnStart += () => { lock (events) events.Add("start"); };
            cw.OnSpeedChange += wpm => { lock (events) events.Add(wpm.ToString()); };
            cw.OnFinish += () => { lock (events) { events.Add("finish"); Monitor.PulseAll(events); } };
            Assert.True(cw.Setup(com, SerialLines.DTR, com, SerialLines.RTS));
            return cw;
        }

        // Keys text at wpm and checks the events, marks and gaps. A busy machine can only make a
        // wait longer, so a run whose lengths are off is tried again, up to three times.
        static void Keyed(string com, double wpm, string text, Action<List<string>, List<double>, List<double>> check)
        {
            for (int attempt = 1; ; attempt++)
            {
                NewTrace();
                var events = new List<string>();
                CWKeyboard cw = Keyer(com, events);
                cw.WPM = wpm;
                // The lock is taken before Add, so OnFinish cannot pulse before Monitor.Wait is
                // listening; Wait releases the lock while it waits.
                lock (events)
                {
                    cw.Add(text);
                    Assert.True(Monitor.Wait(events, 60000));
                }
                // Dispose comes before the trace is read, so the final line drop that Marks
                // removes has been written.
                cw.Dispose();
                List<double> gaps, marks = Marks(com, "DTR", out gaps);
                // A failure in check is swallowed on the first two attempts and rethrown on the
                // third; every attempt uses a fresh trace file.
                try { check(events, marks, gaps); return; }
                catch (Exception) when (attempt < 3) { }
            }
        }

        [Fact]
        public void KeysTheTextWithPttAround()
        {
            using (new Pty(41))
                Keyed("COM41", 15, "CQ TE", (events, marks, gaps) =>
                {
                    // At 15 WPM the dit is 1200/15 = 80 ms. CQ TE is keyed as two characters, a
                    // word space, then T and E.
                    Assert.Equal("-.-. --.- / - .", Morse(marks, gaps, 80));
                    // Only the dots, marks under two dits, are averaged and compared with 80 ms.
                    Near(new[] { 80.0 }, new List<double> { marks.Where(m => m < 160).Average() });
                    List<string> lines = File.ReadAllLines(trace).Where(l => l.Contains("COM41") && l.EndsWith(" 1")).ToList();
                    // The first line raised on the port is RTS, so PTT rises before the first key
                    // mark, and the last RTS change drops it.
                    Assert.EndsWith("RTS 1", lines[0]);
                    Assert.EndsWith("DTR 1", lines[1]);
                    Assert.EndsWith("RTS 0", File.ReadAllLines(trace).Last(l => l.Contains("COM41 RTS")));
                    // No speed command appears, so only start and finish are raised.
                    Assert.Equal(new[] { "start", "finish" }, events);
                });
        }

        [Fact]
        public void SpeedCommands()
        {
            using (new Pty(42))
                Keyed("COM42", 20, "[25]E[s30]E'AR [50%]E[S]E[W0,5][3]E|E[150]E", (events, marks, gaps) =>
                {
                    // Speed commands set absolute values, [50%] takes half of the current 30 to
                    // give 15, and [S] brings back 30. Values are held between 5 and 99: [3]
                    // becomes 5 and [150] becomes 99, whose 1200/99 ≈ 12.1 ms dit is the last
                    // mark.
                    Assert.Equal(new[] { "25", "30", "15", "30", "5", "99", "finish" }, events.Where(e => e != "start"));
                    Near(new[] { 48, 40, 40, 120, 40, 120, 40, 80, 40, 240, 240, 12.1 }, marks);
                    // 'AR: one character; | adds half a dit; [W0,5] waits half a second
                    Near(new[] { 240, 120, 40, 40, 40, 40, 640, 240, 500 + 120 + 720 + 720, 120 + 720, 72.7 }, gaps);
                });
            // A decimal point reads the same in a culture whose decimal separator is a comma.
            CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("de-DE");
            try
            {
                using (new Pty(42))
                    Keyed("COM42", 20, "[22.5]E", (events, marks, gaps) => Assert.Equal(new[] { "start", "22,5", "finish" }, events));
            }
            finally { CultureInfo.DefaultThreadCurrentCulture = null; }
        }

        [Fact]
        public void SetupFailures()
        {
            // Only COM44 exists here. A missing key port makes Setup fail with an error message. A
            // missing PTT port also makes it fail, but the key port is kept and pttPort stays
            // empty.
            using (new Pty(44))
            {
                var events = new List<string>();
                var cw = new CWKeyboard();
                cw.OnFinish += () => { lock (events) { events.Add("finish"); Monitor.PulseAll(events); } };
                Assert.False(cw.Setup("COM77", SerialLines.DTR, "", SerialLines.none));
                Assert.StartsWith("Error opening COM77", cw.SetupErrorMessage);
                Assert.False(cw.Setup("COM44", SerialLines.DTR, "COM78", SerialLines.RTS));
                Assert.Equal("", cw.pttPort);
                lock (events)
                {
                    cw.Add("E");
                    Assert.True(Monitor.Wait(events, 5000));
                }
                cw.Dispose();
                // Exactly one DTR rise on COM44 shows that the E was still keyed without PTT.
                Assert.Single(File.ReadAllLines(trace), l => l.EndsWith("COM44 DTR 1"));
            }
        }

        [Fact]
        public void AddAfterTheTextIsSent()
        {
            using (new Pty(45))
            {
                var events = new List<string>();
                CWKeyboard cw = Keyer("COM45", events);
                lock (events)
                    for (int i = 0; i < 2; i++)   // more than the buffer holds in all
                    {
                        cw.Add(new string(' ', 6000));
                        Assert.True(Monitor.Wait(events, 5000));
                    }
                // Once everything has been sent, Backspace has nothing to remove and returns
                // false.
                Assert.False(cw.Backspace());
                // An empty Add starts no run: 300 ms later the keyer is not running and PTT is
                // still down.
                cw.Add("");
                Thread.Sleep(300);
                Assert.False(cw.Running);
                Assert.EndsWith("COM45 RTS 0", File.ReadAllLines(trace).Last(l => l.Contains("COM45 RTS")));
                cw.Dispose();
            }
        }

        [Fact]
        public void BackspacePauseAndTune()
        {
            using (new Pty(43))
            {
                var events = new List<string>();
                CWKeyboard cw = Keyer("COM43", events);
                cw.Tune = false;
                cw.WPM = 10;
                lock (events)
                {
                    cw.Add("EEEE");
                    // Backspace removes the last of the four Es before it is sent, so three marks
                    // follow.
                    Assert.True(cw.Backspace());
                    while (!cw.Running) Thread.Sleep(10);
                    cw.Paused = false;   // not paused: starts no second sender
                    cw.Paused = true;
                    // At 10 WPM the pause holds the run: 1.5 s later it is still running, with
                    // only the first E keyed.
                    Thread.Sleep(1500);
                    Assert.True(cw.Running);
                    Assert.Single(File.ReadAllLines(trace), l => l.EndsWith("COM43 DTR 1"));
                    cw.Paused = false;
                    Assert.True(Monitor.Wait(events, 60000));
                }
                Assert.Equal(3, File.ReadAllLines(trace).Count(l => l.EndsWith("COM43 DTR 1")));
                // Tune raises PTT and holds the key down; turning it off drops both lines.
                cw.Tune = true;
                Assert.EndsWith("COM43 RTS 1", File.ReadAllLines(trace).Last(l => l.Contains("COM43 RTS")));
                Assert.EndsWith("COM43 DTR 1", File.ReadAllLines(trace).Last(l => l.Contains("COM43 DTR")));
                cw.Tune = false;
                Assert.EndsWith("COM43 DTR 0", File.ReadAllLines(trace).Last(l => l.Contains("COM43 DTR")));
                Assert.EndsWith("COM43 RTS 0", File.ReadAllLines(trace).Last(l => l.Contains("COM43 RTS")));
                cw.Add("EE");
                Thread.Sleep(100);
                // Clearing while the first E is keyed drops the second E without ending that
                // character.
                cw.clearBuffer();   // while the first E is sent
                lock (events)
                {
                    cw.Add("T");
                    Assert.True(Monitor.Wait(events, 5000));
                    cw.Add("EE");
                    cw.Paused = true;
                    Thread.Sleep(700);
                    cw.clearBuffer();   // ends the paused run: the next Add sends
                    cw.Add("T");
                    Assert.True(Monitor.Wait(events, 5000));
                }
                // The count covers every DTR rise since the keyer was opened, the tuning one
                // included.
                Assert.Equal(8, File.ReadAllLines(trace).Count(l => l.EndsWith("COM43 DTR 1")));
                cw.Dispose();
            }
        }
    }
}
