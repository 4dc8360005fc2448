/*
 * Tests ADIF, which maps ADIF tag names to LOGFIELDS rows of a TempLogDatabase. Setting DataSource
 * loads the fields. GetLOGicAdifFieldInfo picks the import field for an ADIF name and DXCC number,
 * and GetLOGicFieldInfo gives a field's ADIF info for export. Duplicate field names or a path with
 * no database make the setter throw.
 */
using System;
using LANNONOR.LOGic.ADIF;
using Xunit;

namespace LOGic.Tests
{
    public class LOGicADIFTests
    {
        /// <summary>
        /// A blank Adif_Name means the field name is used (STATE, SERIAL); STATE and VE_PROV share
        /// ADIF name STATE and differ by DXCCState; POWER is import only, SERIAL export only, NOTES
        /// neither, and DIST is calculated.
        /// </summary>
        const string Fields = @"
            INSERT INTO LOGFIELDS (Field_Name, Field_Type, Adif_Name, User, Import, Export, DXCCState) VALUES
                ('STATE', 'C', '', 0, 1, 1, 291), ('VE_PROV', 'C', 'STATE', 0, 1, 1, 1), ('POWER', 'F', 'TX_PWR', 1, 1, 0, 0),
                ('SERIAL', 'I', '', 1, 0, 1, 0), ('NOTES', 'C', '', 0, 0, 0, 0);
            INSERT INTO LOGFIELDS (Field_Name, Field_Type, Import, Export, Calcfldex) VALUES ('DIST', 'F', 1, 1, 'dist()');";

        [Fact]
        public void MapsAdifNamesToLogFieldsAndBack()
        {
            using (var db = new TempLogDatabase(Fields))
            {
                var adif = new ADIF { DataSource = db.Path };
                Assert.Equal("STATE", adif.GetLOGicAdifFieldInfo("STATE", 291).Name);
                Assert.Equal("VE_PROV", adif.GetLOGicAdifFieldInfo("STATE", 1).Name);
                ADIF.FieldInfo power = adif.GetLOGicAdifFieldInfo("TX_PWR", 0);
                Assert.Equal("POWER", power.Name);
                // Field type F is reported as "N".
                Assert.Equal("N", power.Type);
                ADIF.FieldInfo prov = adif.GetLOGicFieldInfo("VE_PROV");
                Assert.Equal("STATE", prov.ADIFName);
                Assert.Equal(1, prov.DXCCState);
                Assert.Equal("SERIAL", adif.GetLOGicFieldInfo("SERIAL").ADIFName);
            }
        }

        [Fact]
        public void UnmappedOrAmbiguousNamesGiveNull()
        {
            using (var db = new TempLogDatabase(Fields))
            {
                var adif = new ADIF { DataSource = db.Path };
                // DXCC 0 can't choose between the two STATE import fields, so no field is
                // returned.
                Assert.Null(adif.GetLOGicAdifFieldInfo("STATE", 0));     // two import fields, no DXCC
                Assert.Null(adif.GetLOGicAdifFieldInfo("STATE", 230));   // none for this DXCC
                Assert.Null(adif.GetLOGicAdifFieldInfo("SERIAL", 291));  // export only
                Assert.Null(adif.GetLOGicAdifFieldInfo("DIST", 0));      // calculated
                Assert.Null(adif.GetLOGicAdifFieldInfo("NOTES", 0));     // neither import nor export
                Assert.Null(adif.GetLOGicFieldInfo("POWER"));            // import only
            }
        }

        [Fact]
        public void DuplicateFieldOrNoDatabaseFailsTheDataSource()
        {
            using (var db = new TempLogDatabase(Fields + "INSERT INTO LOGFIELDS (Field_Name, Field_Type, Import) VALUES ('STATE', 'C', 1);"))
            {
                // A second STATE row makes the setter throw with "same key"; a folder path gives
                // the SQLite open message.
                Assert.Contains("same key", Assert.Throws<Exception>(() => new ADIF { DataSource = db.Path }).Message);
                Assert.Contains("unable to open database file", Assert.Throws<Exception>(() => new ADIF { DataSource = db.Folder }).Message);
            }
        }
    }
}
