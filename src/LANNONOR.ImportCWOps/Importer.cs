/*
 * Reads the first worksheet of an Excel file into an array of cwOps records. Import registers
 * cwOpsClassMap so each listed column fills one property, skips blank lines and the rows before
 * the heading row, then replaces a "--" StateProv with null. State and VEProv route StateProv by
 * the first letter of DXCC, and Name joins the two trimmed name parts.
 */
using ExcelMapper;
using System.IO;
using System.Linq;

namespace LANNONOR.ImportCWOps
{
    public class Importer
    {
        public cwOps[] Import(string FileName)
        {
            // Excel Structure
            using ( var fs = File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite) )
            using ( var importer = new ExcelImporter(fs) )
            {
                importer.Configuration.RegisterClassMap<cwOpsClassMap>();
                importer.Configuration.SkipBlankLines = true;

                var sheet = importer.ReadSheet();
                // Rows up to this heading row are not returned as data.
                sheet.HeadingIndex = 6;
                // Read the cwOps details
                var cwOps = sheet.ReadRows<cwOps>().ToArray();
                // Get rid of excess characters
                foreach ( var item in cwOps ) 
                    if ( item.StateProv == "--" )
                        item.StateProv = null;

                return cwOps;
            }
        }

        public class cwOps
        {
            public string CallSign { get; set; }
            public string Number { get; set; }
            public string FirstName { get; set; }
            public string LastName { get; set; }
            
            public string Name { 
                // Each part is trimmed and null counts as empty, so " Ann " with a null LastName
                // gives "Ann ", and two nulls give a single space.
                get => ( FirstName ?? "" ).Trim() + " " + ( LastName ?? "" ).Trim();
            }
            
            public string DXCC { get; set; }
            public string StateProv { get; set; }
            public string State { 
                get {
                    // Only a DXCC starting with "K" yields StateProv; any other or empty DXCC
                    // yields "".
                    if ( !string.IsNullOrEmpty(DXCC) && DXCC.Substring(0, 1) == "K" )
                        return StateProv;
                    else
                        return "";
                }
            }
            public string VEProv { 
                get {
                    if ( !string.IsNullOrEmpty(DXCC) && DXCC.Substring(0, 1) == "V" )
                        return StateProv;
                    else
                        return "";
                }
            }
            
            public string URL { get; set; }
            public string Bio { get; set; }
        }

        public class cwOpsClassMap : ExcelClassMap<cwOps>
        {
            public cwOpsClassMap()
            {
                Map( cwOps => cwOps.CallSign ).WithColumnIndex( index: 2 );
                Map( cwOps => cwOps.Number ).WithColumnIndex( index: 3 );
                Map( cwOps => cwOps.FirstName ).WithColumnIndex( index: 4 );
                Map( cwOps => cwOps.LastName ).WithColumnIndex( index: 5 );
                Map( cwOps => cwOps.DXCC ).WithColumnIndex( index: 6 );
                Map( cwOps => cwOps.StateProv ).WithColumnIndex( index: 7 );
                Map( cwOps => cwOps.URL ).WithColumnIndex( index: 8 );
                Map( cwOps => cwOps.Bio ).WithColumnIndex( index: 9 );
            }

        }
    }
}
