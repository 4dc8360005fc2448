/*
 * Checks that the voice keyer's PlayQueue raises PTT on a serial line while a clip plays and drops
 * it afterwards, and that a port which fails to open leaves PTT unset. The first test watches RTS
 * through a second Pool user of the same port and times how long it stays high. The second points
 * WSC_COM62 at a missing path so that Setup throws.
 */
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using LANNONOR.ComPort;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>034's voice keyer queue: PTT follows playback. The line is read through a second
    /// user of the pooled port (the trace file's setting is shared with other test classes).</summary>
    [Collection("DirectSound")]
    public class PlaySoundPTTTests
    {
        [Fact]
        public void PttUpWhileTheClipPlaysAndDownAfter()
        {
            string wav = Path.GetTempFileName();
            var m = new MemoryStream();
            var w = new BinaryWriter(m);   // 600 ms of silence, 8000 Hz mono 16 bit
            w.Write(Encoding.ASCII.GetBytes("RIFF")); w.Write(36 + 9600); w.Write(Encoding.ASCII.GetBytes("WAVEfmt ")); w.Write(16);
            w.Write((short)1); w.Write((short)1); w.Write(8000); w.Write(16000); w.Write((short)2); w.Write((short)16);
            // The data chunk is 9600 zero bytes: 8000 samples/s × 2 bytes × 0.6 s.
            w.Write(Encoding.ASCII.GetBytes("data")); w.Write(9600); w.Write(new byte[9600]);
            File.WriteAllBytes(wav, m.ToArray());
            using (new Pty(61))
            {
                var q = new LANNONOR.LOGic.Sound.PlayQueue();
                Assert.True(q.Open(0, ""));
                q.Setup("COM61", SerialLines.RTS);
                Assert.Equal(SerialLines.RTS, q.pttLine);
                var probe = new Pool();
                Assert.True(probe.Setup("COM61", 0, 0, "probe", false, false, false));
                IPort port = probe.Library.Port;
                // RTS is low before anything plays.
                Assert.False(port.RtsEnable);

                var clock = Stopwatch.StartNew();
                Assert.True(q.AddFile(wav));
                // RTS is already high when AddFile returns, well before the clip ends.
                Assert.True(port.RtsEnable);
                while (port.RtsEnable && clock.ElapsedMilliseconds < 10000)
                    Thread.Sleep(5);
                // RTS must stay up for the clip's 600 ms, less a 10 ms margin, and drop within 3
                // s.
                Assert.InRange(clock.ElapsedMilliseconds, 590, 3000);

                q.Dispose();
                // After the queue is disposed, the probe is the pooled port's only instance.
                Assert.Equal(1, probe.InstanceCount);   // the queue let go of the port
                probe.Dispose();
            }
            File.Delete(wav);
        }

        [Fact]
        public void APortThatFailsToOpenLeavesPttUnset()
        {
            System.Environment.SetEnvironmentVariable("WSC_COM62", "/nonexistent/com62");
            var q = new LANNONOR.LOGic.Sound.PlayQueue();
            Assert.StartsWith("Error opening COM62", Assert.ThrowsAny<System.Exception>(() => q.Setup("COM62", SerialLines.DTR)).Message);
            Assert.Equal("", q.pttPort);
            // With no PTT port set, setting PTT and disposing must not throw.
            q.PTT = true;
            q.Dispose();
        }
    }
}
