/*
 * Tests drive each rotor model through a Pty: the test reads the exact commands the model writes
 * and answers with replies, so it can check both the command strings and how replies become
 * headings. Start runs blocking calls such as Read on their own threads. That lets the test read
 * the pty and reply while the rotor waits. Every test uses its own COM port from 51 to 57, except
 * the last one, which uses Dummy_Test with no port and counts HeadingChanged events instead.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using LANNONOR.LOGic.RotorIfc;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>Each test plays the rotor at the far end of a Pty (COM51-57).</summary>
    public class RotorTests
    {
        // own threads, not the pool's: its few threads are all blocked while the tests wait
        static Task<T> Start<T>(Func<T> f)
        {
            return Task.Factory.StartNew(f, TaskCreationOptions.LongRunning);
        }

        /// <summary>
        /// Reads exactly count characters from the pty on a separate thread. If they don't arrive
        /// within 5 seconds, the assertion fails with "nothing sent" instead of hanging the run;
        /// t.Result is only read after Wait has returned true.
        /// </summary>
        static string Expect(Pty pty, int count)
        {
            var t = Start(() => pty.Receive(count));
            Assert.True(t.Wait(5000), "nothing sent");
            return t.Result;
        }

        /// <summary>
        /// The model must be a RotorBase subclass with a public parameterless constructor. If Setup
        /// returns false, its ErrorMessage becomes the failure text.
        /// </summary>
        static RotorBase Open(Type model, int com, bool reverse = false)
        {
            var rotor = (RotorBase)Activator.CreateInstance(model);
            Assert.True(rotor.Setup("COM" + com, 9600, 1, "test", reverse), rotor.ErrorMessage);
            return rotor;
        }

        /// <summary>
        /// All three models send the same aim and stop text. RotorEZ has a null reply: the test
        /// calls Read without checking any poll and expects -999. The other two differ only in
        /// reply layout, digits then ";" against ";" then digits.
        /// </summary>
        [Theory]
        [InlineData(typeof(RotorEZ), 51, null)]
        [InlineData(typeof(HyGain_DCU1), 52, "093;")]
        [InlineData(typeof(EasyRotor), 53, ";093")]
        public async Task DcuFamilyAimsReadsAndStops(Type model, int com, string reply)
        {
            using (var pty = new Pty(com))
            using (var rotor = Open(model, com))
            {
                rotor.Aim_Short(93, 0);
                // 93 is sent as three digits, "093", which makes the aim command 11 characters
                // long.
                Assert.Equal("AP1093;AM1;", Expect(pty, 11));
                if (reply == null)
                    Assert.Equal(-999, rotor.Read());
                else
                {
                    // Read blocks until a reply arrives, so it runs on its own thread while the
                    // test takes the "AI1;" poll and answers it.
                    var read = Start(() => rotor.Read());
                    Assert.Equal("AI1;", Expect(pty, 4));
                    pty.Send(reply);
                    Assert.Equal(93, await read);
                    // With no answer, Read gives -999; the await lasts as long as the rotor's own
                    // read timeout.
                    read = Start(() => rotor.Read());     // no reply
                    Assert.Equal("AI1;", Expect(pty, 4));
                    Assert.Equal(-999, await read);
                }
                rotor.Stop();
                Assert.Equal(";", Expect(pty, 1));
            }
        }

        /// <summary>
        /// The raw values fit adding the offset, then 180 for the long path, then 180 for reverse,
        /// all mod 360. Read-back removes the reverse turn and the offset but not the long-path
        /// turn. Row 1: 350+20=370 becomes 10, reversed gives 190; reading 190 gives
        /// 190-180-20=-10, which is 350. Row 3: 30+10+180+180=400 becomes 040, read back as
        /// 40-180-10=-150, which is 210.
        /// </summary>
        [Theory]
        [InlineData(true, false, 350, 20, "190", 350)]
        [InlineData(false, true, 30, 0, "210", 210)]
        [InlineData(true, true, 30, 10, "040", 210)]
        public async Task PathReverseAndOffsetTurnTheHeading(bool reverse, bool longPath, double deg, double offset, string raw, double readBack)
        {
            using (var pty = new Pty(54))
            using (var rotor = Open(typeof(HyGain_DCU1), 54, reverse))
            {
                if (longPath) rotor.Aim_Long(deg, offset); else rotor.Aim_Short(deg, offset);
                Assert.Equal("AP1" + raw + ";AM1;", Expect(pty, 11));
                var read = Start(() => rotor.Read());
                // The poll text isn't checked here; it is only read so the answer below follows
                // it.
                Expect(pty, 4);
                pty.Send(raw + ";");
                Assert.Equal(readBack, await read);
            }
        }

        /// <summary>
        /// Only the stop text differs: the plain model sends "S\r", and the px model sends "A\r"
        /// before it.
        /// </summary>
        [Theory]
        [InlineData(typeof(M2_2800), 55, "S\r")]
        [InlineData(typeof(M2_2800px), 56, "A\rS\r")]
        public void M2TakesTheHeadingFromEachReply(Type model, int com, string stop)
        {
            using (var pty = new Pty(com))
            using (var rotor = Open(model, com))
            {
                rotor.Aim_Short(120, 0);
                Assert.Equal("A120\r", Expect(pty, 5));
                // Before any reply has come, Read reports the heading just aimed at.
                Assert.Equal(120, rotor.Read());
                pty.Send("A=300 -180\n");         // replies end in a linefeed
                // The reply is handled asynchronously, so Read is retried up to 20 times at 50 ms
                // (about a second). The assertion after the loop catches a reply that never took
                // effect. Only the first number after "A=" is expected as the heading.
                for (int n = 0; n < 20 && rotor.Read() != 300; n++) Thread.Sleep(50);
                Assert.Equal(300, rotor.Read());
                rotor.Stop();
                Assert.Equal(stop, Expect(pty, stop.Length));
            }
        }

        [Fact]
        public void FT5000TurnsEachWayAndStopsAtTheTarget()
        {
            using (var pty = new Pty(57))
            using (var rotor = Open(typeof(FT5000), 57))
            {
                // answers each poll with the heading until a command comes
                Func<int, string> command = heading =>
                {
                    // Reads one message at a time up to its ";". Each "RO;" poll is answered with
                    // the heading in four digits plus "000;" (95 gives "RO0095000;"), and the
                    // first message that isn't a poll is returned.
                    for (;;)
                    {
                        string c = "";
                        while (!c.EndsWith(";")) c += Expect(pty, 1);
                        if (c != "RO;") return c;
                        pty.Send(string.Format("RO{0:0000}000;", heading));
                    }
                };
                Assert.Equal("RO;", Expect(pty, 3));
                // A reply that isn't a number must neither change the heading nor stop the
                // polling.
                pty.Send("RO0x2y000;");           // not a number: polling goes on
                Assert.Equal("RO;", Expect(pty, 3));
                pty.Send("RO0200000;");
                // The reply is processed in the background, so the test waits before reading the
                // heading.
                Thread.Sleep(200);
                Assert.Equal(200, rotor.Read());

                rotor.Aim_Short(195, 0);          // within 10 degrees: nothing sent
                Thread.Sleep(200);
                // 90 is below the heading 200, so the rotor sends "RO1;". When a poll then reports
                // 95, within 10 of 90, it sends "RO0;". Later, 330 to 90 also gives "RO1;", and 95
                // to 300 gives "RO2;". The direction follows whether the target is below or above
                // the heading, not which way round is shorter.
                rotor.Aim_Short(90, 0);
                Assert.Equal("RO1;", command(200));
                Assert.Equal("RO0;", command(95));
                rotor.Aim_Short(300, 0);
                Assert.Equal("RO2;", command(95));
                Assert.Equal("RO0;", command(330));   // passed the target
                rotor.Aim_Short(90, 0);
                Assert.Equal("RO1;", command(330));
                // After the turn command the rotor keeps polling; answering 200 puts it mid-turn
                // before the next aim.
                Assert.Equal("RO;", Expect(pty, 3));
                pty.Send("RO0200000;");
                Thread.Sleep(200);
                rotor.Aim_Short(300, 0);          // while turning: that turn stops, then this one starts
                Assert.Equal("RO0;", command(200));
                Assert.Equal("RO2;", command(200));
                Assert.Equal("RO0;", command(300));
            }
        }

        [Fact]
        public void PollRaisesHeadingChangedOnlyWhenItChanges()
        {
            var headings = new List<double>();
            using (var rotor = new Dummy_Test { IsReverse = true })
            {
                // Entries are added under the same lock that the final assertion reads under,
                // because events can come from the poll timer rather than the test thread.
                rotor.EventHandler.HeadingChanged += h => { lock (headings) headings.Add(h); };
                rotor.Aim_Short(190, 0);           // 10 in the rotor's frame
                Thread.Sleep(100);
                rotor.Poll = true;
                // Waits up to about 10 seconds for the first two events. The expected list is 185
                // on the way, then 190 at the target.
                for (int n = 0; n < 200 && headings.Count < 2; n++) Thread.Sleep(50);
                Thread.Sleep(1500);                // one more poll, at the target: no event
                rotor.Poll = true;                 // again: the heading now, and still one timer
                rotor.Poll = false;
                rotor.Aim_Short(200, 0);
                Thread.Sleep(1500);                // polling is off: the turn raises nothing
                lock (headings) Assert.Equal(new double[] { 185, 190, 190 }, headings);
            }
        }
    }
}
