/*
 * Tests Importer.Import on a spreadsheet built at run time. WriteXlsx zips a minimal package of
 * content types, package and workbook relationships, the workbook and one sheet into a temp .xlsx
 * file. The test lays out a title row, blank rows, a heading row starting in column C and member
 * rows with a blank line among them. It then checks which rows become members and how the name,
 * state and province fields are filled.
 */
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using LANNONOR.ImportCWOps;
using Xunit;

namespace LOGic.Tests
{
    public class ImportCWOpsTests
    {
        // A minimal .xlsx: one sheet of inline-string cells, the given rows from A1.
        static string WriteXlsx(params string[][] rows)
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xlsx");
            const string rel = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
            var sheet = new StringBuilder();
            for (int r = 0; r < rows.Length; r++)
            {
                sheet.Append("<row r=\"" + (r + 1) + "\">");
                for (int c = 0; c < rows[r].Length; c++)
                    if (rows[r][c] != "")
                        sheet.Append("<c r=\"" + (char)('A' + c) + (r + 1) + "\" t=\"inlineStr\"><is><t>" + rows[r][c] + "</t></is></c>");
                sheet.Append("</row>");
            }
            // The archive is disposed before the path is returned, so the file on disk is
            // complete.
            using (var zip = ZipFile.Open(file, ZipArchiveMode.Create))
            {
                void Add(string name, string xml)
                {
                    // Disposing the writer flushes and closes each entry's stream.
                    using (var w = new StreamWriter(zip.CreateEntry(name).Open())) w.Write(xml);
                }
                Add("[Content_Types].xml", "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"xml\" ContentType=\"application/xml\"/></Types>");
                // The rId1 relationships chain the package to xl/workbook.xml, and the workbook to
                // worksheets/sheet1.xml.
                Add("_rels/.rels", "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"" + rel + "/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>");
                Add("xl/workbook.xml", "<workbook xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\" xmlns:r=\"" + rel + "\"><sheets><sheet name=\"Roster\" sheetId=\"1\" r:id=\"rId1\"/></sheets></workbook>");
                Add("xl/_rels/workbook.xml.rels", "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"" + rel + "/worksheet\" Target=\"worksheets/sheet1.xml\"/></Relationships>");
                Add("xl/worksheets/sheet1.xml", "<worksheet xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\"><sheetData>" + sheet + "</sheetData></worksheet>");
            }
            return file;
        }

        [Fact]
        public void ImportReadsRowsBelowTheHeadingSkippingBlankLines()
        {
            var empty = new string[0];
            // The title is row 1, five empty rows follow, the heading is row 7, and the members
            // sit in rows 8, 10 and 11 with row 9 blank.
            string file = WriteXlsx(new[] { "CWops roster" }, empty, empty, empty, empty, empty,
                new[] { "", "", "Call", "Number", "First", "Last", "DXCC", "State", "URL", "Bio" },
                new[] { "", "", "K1AB", "1001", "John", "Smith", "K", "CT", "http://k1ab.example" },
                empty,
                new[] { "", "", "VE3XY", "1002", "Ann", "", "VE", "ON" },
                new[] { "", "", "DL1ZZ", "1003", "Hans", "Meier", "DL", "--" });
            try
            {
                var m = new Importer().Import(file);
                Assert.Equal(new[] { "K1AB", "VE3XY", "DL1ZZ" }, m.Select(x => x.CallSign));
                Assert.Equal("1001", m[0].Number);
                // Name is First, a space and Last, so a missing last name gives "Ann ".
                Assert.Equal("John Smith", m[0].Name);
                // The same State column fills State for K1AB and VEProv for VE3XY, leaving the
                // other empty; DL1ZZ's "--" leaves StateProv null.
                Assert.Equal("CT", m[0].State);
                Assert.Equal("", m[0].VEProv);
                Assert.Equal("http://k1ab.example", m[0].URL);
                Assert.Equal("Ann ", m[1].Name);
                Assert.Equal("ON", m[1].VEProv);
                Assert.Equal("", m[1].State);
                Assert.Null(m[2].StateProv);
            }
            finally { File.Delete(file); }
        }
    }
}
