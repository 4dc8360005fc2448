/*
 * Checks Watch, which follows an ADIF log file and raises DataReceived for each record added after
 * SetFile, together with the number passed to SetFile. Wait polls for up to 10 s until n records
 * arrive and returns them trimmed and sorted, so the order of events is not checked.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Threading;
using LANNONOR.NewRecordWatcher;
using Xunit;

namespace LOGic.Tests
{
    public class NewRecordWatcherTests
    {
        static string[] Wait(ConcurrentQueue<string> got, int n)
        {
            for (int i = 0; i < 100 && got.Count < n; i++) Thread.Sleep(100);
            return got.Select(s => s.Trim()).OrderBy(s => s).ToArray();
        }

        [Fact]
        public void AppendedRecordsAreRaisedOldOnesAreNot()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".adi");
            // The record already in the file must not be raised.
            File.WriteAllText(file, "h <eoh>\n<call:4>OLD1 <eor>\n");
            var got = new ConcurrentQueue<string>();
            using (var w = new Watch())
            {
                w.DataReceived += (d, hwnd) => got.Enqueue(hwnd + ":" + d.Trim());
                Assert.True(w.SetFile(file, 7));
                // The second record arrives in two pieces 500 ms apart. It is raised once, whole,
                // without its <eor>.
                File.AppendAllText(file, "<call:4>K1AB <eor>\n<call:4>G4");
                Thread.Sleep(500);
                File.AppendAllText(file, "AA <eor>\n");
                Assert.Equal(new[] { "7:<call:4>G4AA", "7:<call:4>K1AB" }, Wait(got, 2));
            }
            File.Delete(file);
        }

        [Fact]
        public void ProcessNewTextStripsHeaderAtStartAndKeepsTheTail()
        {
            var got = new ConcurrentQueue<string>();
            var w = new Watch();
            w.DataReceived += (d, hwnd) => got.Enqueue(d);
            // Text up to <EOH> is dropped whatever its case. The part after the last <eor> is kept
            // and joined to the next text, so c + d gives cd.
            w.ProcessNewText("hdr <EOH>a<EOR>b<eor>c");
            w.ProcessNewText("d<eor>");
            Assert.Equal(new[] { "a", "b", "cd" }, Wait(got, 3));
        }
    }
}
