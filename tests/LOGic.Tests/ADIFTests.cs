/*
 * Checks the ADIF reader end to end: ADIFFile.Open loads a file and exposes its header fields and
 * record count, and GetNextRecord returns each record's raw text, which ADIFRecord.ImportRecord
 * turns into typed fields that can be edited and exported.
 */
using System;
using System.IO;
using LANNONOR.UtilFunctions.HamFunctions.ADIF;
using Xunit;

namespace LOGic.Tests
{
    public class ADIFTests
    {
        [Fact]
        public void OpenReadsHeaderRecordsAndExports()
        {
            string file = Path.GetTempFileName();
            // The header ends at <EOH>, tag names mix upper and lower case, and the D, N and L
            // type indicators make Value a DateTime, a double and a bool.
            File.WriteAllText(file, "Log <ADIF_VER:5>3.1.0 <EOH>\n<CALL:4>K1AB <QSO_DATE:8:D>20240131 <FREQ:6:N>14.074 <QSL_RCVD:1:L>y <eor>\n<call:5>W1XYZ <EOR>\n");
            var f = new ADIFFile();
            Assert.True(f.Open(file));
            Assert.Equal("3.1.0", f.HeaderFields.Field("adif_ver").StringRepresentation);
            Assert.Equal(2, f.RecordCount);

            var r = new ADIFRecord();
            r.ImportRecord(f.GetNextRecord());
            Assert.Equal(new DateTime(2024, 1, 31), r.Field("QSO_DATE").Value);
            Assert.Equal(14.074, r.Field("FREQ").Value);
            Assert.Equal(true, r.Field("QSL_RCVD").Value);
            r.Update("rst_sent", "599");
            r.Delete("FREQ");
            // Export writes each field without its type indicator, upper-cases the added name and
            // puts it after the fields kept.
            Assert.Equal("<CALL:4>K1AB <QSO_DATE:8>20240131 <QSL_RCVD:1>y <RST_SENT:3>599 ", r.ExportRecord());

            // Raw record text keeps the newline before it and leaves out the end tag.
            Assert.Equal("\n<call:5>W1XYZ ", f.GetNextRecord());
            Assert.Null(f.GetNextRecord());
            File.Delete(file);
        }

        [Fact]
        public void OpenFailureEmptyFieldsAndMissingDxcc()
        {
            var f = new ADIFFile();
            Assert.False(f.Open(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".adi")));
            Assert.NotNull(f.ErrorMessage);

            var r = new ADIFRecord();
            // A zero length and a non-numeric length both leave their field out, so only CALL is
            // counted.
            r.ImportRecord("<CALL:4>K1AB <NAME:0> <RST:x>59");
            Assert.Equal(1, r.Count);
            Assert.Equal("0", r.Field("DXCC").StringRepresentation);

            r.ImportRecord("<CALL:4>K1AB <QSL_RCVD:0:L> <FORCE_INIT:1:L>  <EOR>");
            Assert.Equal(2, r.Count);
            // The one-character value is a space, which an L field reads as false.
            Assert.Equal(false, r.Field("FORCE_INIT").Value);
        }
    }
}
