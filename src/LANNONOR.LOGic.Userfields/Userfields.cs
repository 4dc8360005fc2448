/*
 * Holds a log record's user-defined fields as a name-to-field dictionary and converts them to and
 * from a packed text form of "NAME:value|" pairs. Setting DataSource loads field definitions
 * (type, upshift, enabled) from the Logfields table, and UpdateField uses them to parse and
 * normalise each value, while names with no definition are kept as plain text. Adding, removing or
 * clearing entries raises an event that clears the cached packed string, and the Raw properties
 * rebuild it on demand, split into two parts for storage. DataSource should be set before values
 * are loaded, or every field is treated as untyped text.
 */
using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using System.Text;
using System.Data.Entity.Validation;
using System.Globalization;
using LOGicModel;

using LANNONOR.UtilFunctions;



namespace LANNONOR.LOGic.Userfields
{
    public class Userfields  // object stored in the Log Record Table.  
    {
        /// <summary>
        /// One field of a record: the parsed Value, the type code from its definition, and the text
        /// written to the packed form. An empty StringRepresentation means the field is left out of
        /// the packed string.
        /// </summary>
        public class Field
        {
            public string Name { get; set; }
            public dynamic Value { get; set; }
            public string Type { get; set; }
            public string StringRepresentation { get; set; }
            public bool? Enabled { get; set; }
        }

        /// <summary>
        /// Definition of one field as read from the Logfields table; only rows flagged User and
        /// without a calculated-field expression are loaded into it.
        /// </summary>
        public class UserDefinedFieldInfo
        {
            public string Name { get; set; }
            public string ADIFName { get; set; }
            public bool User { get; set; }
            public string Type { get; set; }
            public bool Upshift { get; set; }
            public bool Enabled { get; set; }
            public int DXCCState { get; set; }
        }



        /// <summary>
        /// Keyed by the upper-cased field name; filled by the DataSource setter and read through
        /// GetLOGicFieldInfo.
        /// </summary>
        private Dictionary<string, UserDefinedFieldInfo> LOGicFieldsTable = new Dictionary<string, UserDefinedFieldInfo>();

        /// <summary>
        /// Null marks the packed string as stale; Changed sets it to null and the Raw properties
        /// rebuild it.
        /// </summary>
        public string _rawUserFields = null; // cached value
        private string _dataSource = null;

        /// <summary>
        /// Subscribing Changed here is what ties dictionary edits to clearing the cached packed
        /// string.
        /// </summary>
        public Userfields()
        {
            UserFieldsData = new MyUserFieldsData();
            UserFieldsData.ChangedEvent += new MyUserFieldsData.ChangedEventHandler(Changed);
        }

        ~Userfields()
        {
            UserFieldsData.ChangedEvent -= new MyUserFieldsData.ChangedEventHandler(Changed);
        }
        public string DataSource
        {
            get
            {
                return _dataSource;
            }

            set
            {
                // The new value is kept even if loading the definitions below throws.
                _dataSource = value;
                try
                {
                    using (var logContext = new LOGicEntities(GetConnectionString.DataSource(_dataSource)))
                    {
                        // Cleared so a new data source replaces the old definitions instead of
                        // merging with them.
                        LOGicFieldsTable.Clear();
                        // ToList pulls every row into memory, so the filter and projection run in
                        // C# rather than in the database; an empty ADIF name falls back to the
                        // field name.
                        var fields = logContext.Logfields.AsNoTracking().
                                   ToList().Where(x => string.IsNullOrWhiteSpace(x.Calcfldex) && x.User).
                                     Select(x => new
                                     {
                                         Name = x.Field_Name,
                                         ADIFName = string.IsNullOrWhiteSpace(x.Adif_Name) ? x.Field_Name : x.Adif_Name,
                                         User = x.User, Type = x.Field_Type,
                                         Upshift = x.Upshift,
                                         Import = x.Import,
                                         Export = x.Export,
                                         Enabled = x.Enabled,
                                         DXCCState = x.DXCCState
                                     });

                        foreach (var record in fields)
                        {
                            // Names are compared upper-cased, so "Rig" and "RIG" count as
                            // duplicates; the throw leaves the table holding only the entries
                            // added before the duplicate.
                            if (LOGicFieldsTable.ContainsKey(record.Name.ToUpper()))
                            {
                                throw new Exception("Duplicate field name in LogFields table: " + record.Name + " Please go to tools/setup/log fields, spotting, and awards tracking, and delete all but one " + record.ADIFName + " entry.");
                            }
                            LOGicFieldsTable.Add(record.Name.ToUpper(), new UserDefinedFieldInfo { Name = record.Name.ToUpper(), ADIFName = record.ADIFName, User = record.User, Type = record.Type, Upshift = record.Upshift, Enabled = record.Enabled, DXCCState = record.DXCCState });
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Every failure, the duplicate message included, is rethrown as a new
                    // Exception whose message comes from WalkExceptions on the caught one.
                    throw new Exception(ex.WalkExceptions());
                }


            }
        }




        /// <summary>
        /// Rebuilds the packed string when the cache is stale, and never returns null.
        /// </summary>
        public string RawUserfields
        {
            get
            {
                if (_rawUserFields == null)
                {
                    MakeRawUserFields();
                }
                if (_rawUserFields == null) return "";
                return _rawUserFields;

            }
        }



        /// <summary>
        /// For example, a 300-character packed string gives characters 0 to 253 here and 254 to 299
        /// from RawUserfields2; LoadUserfields joins the two parts back together before parsing.
        /// </summary>
        public string RawUserfields1  // in the database, there are two userfields fields, each up to 256 chars
        {
            get
            {
                if (_rawUserFields == null)
                {
                    MakeRawUserFields();
                }
                if (_rawUserFields == null) return "";
                if (RawUserfields.Length <= 254) return _rawUserFields;
                return _rawUserFields.Substring(0, 254);
            }
        }

        /// <summary>
        /// Returns "" whenever the whole packed string fits in the first part.
        /// </summary>
        public string RawUserfields2
        {
            get
            {
                if (_rawUserFields == null)
                {
                    MakeRawUserFields();
                }
                if (_rawUserFields == null || _rawUserFields.Length <= 254) return "";
                if (RawUserfields.Length <= 254) return _rawUserFields;
                return _rawUserFields.Substring(254);
            }
        }







        private MyUserFieldsData UserFieldsData;

        /// <summary>
        /// Runs from the dictionary's event and is also called directly by UpdateField.
        /// </summary>
        public void Changed(System.Object source, System.EventArgs args) // if anything is done to the collection, make sure we regenerate the raw version
        {

            _rawUserFields = null;
        }
        /// <summary>
        /// Clear, Add and Remove hide the base methods with new and raise ChangedEvent afterwards;
        /// these versions run only when called through a reference of this type, as the
        /// UserFieldsData field is.
        /// </summary>
        public class MyUserFieldsData : Dictionary<string, Field>
        {
            public delegate void ChangedEventHandler(System.Object source, System.EventArgs args);

            public event ChangedEventHandler ChangedEvent;
            protected virtual void OnChangedEvent()
            {

                if (ChangedEvent != null)
                    ChangedEvent(this, EventArgs.Empty);
            }


            new public void Clear()
            {
                base.Clear();
                OnChangedEvent();
            }

            new public void Add(string Fieldname, Field fieldData)
            {
                base.Add(Fieldname, fieldData);
                OnChangedEvent();
            }

            new public void Remove(string Fieldname)
            {
                base.Remove(Fieldname);
                OnChangedEvent();
            }
        }

        /// <summary>
        /// Entries come out in dictionary enumeration order; for example NOTE "abc" and COUNT 5
        /// give "NOTE:abc|COUNT:5|".
        /// </summary>
        private void MakeRawUserFields()
        {
            StringBuilder sb = new StringBuilder();
            foreach (KeyValuePair<string, Field> field in UserFieldsData)
            {
                if (!String.IsNullOrEmpty(field.Value.StringRepresentation))
                {
                    sb.Append(field.Value.Name + ":" + field.Value.StringRepresentation + "|");
                }

            }
            _rawUserFields = sb.ToString();
        }
        /// <summary>
        /// Case-insensitive lookup that returns null for an unknown name or when no definitions are
        /// loaded.
        /// </summary>
        public UserDefinedFieldInfo GetLOGicFieldInfo(string FieldName)
        {
            FieldName = FieldName.ToUpper();
            if (!LOGicFieldsTable.ContainsKey(FieldName))
                return null;
            return LOGicFieldsTable[FieldName];
        }

        public Field[] Fields
        {
            get
            {
                // The array is new on each call but holds the same Field objects that the
                // dictionary holds.
                Field[] result = UserFieldsData.Select(x => x.Value).ToArray();
                return result;
            }
        }

        public int Count
        {
            get
            {
                return (UserFieldsData.Count);
            }
        }

        /// <summary>
        /// Splitting happens after the two parts are joined, so a pair cut at the 254-character
        /// boundary is rejoined. Only the first colon separates name from value, so "NOTE: a:b |X"
        /// yields NOTE with value "a:b" and skips "X".
        /// </summary>
        public void LoadUserfields(string Rec, string Rec2 = "")
        {

            UserFieldsData.Clear();
            foreach (string field in (Rec + Rec2).Split('|'))
            {
                string thisField = field.Trim();
                int indx = thisField.IndexOf(':');
                if (indx > -1)
                {
                    string Fieldname = thisField.Substring(0, indx).Trim();
                    string Fieldvalue = thisField.Substring(indx + 1, thisField.Length - indx - 1).Trim();

                    UpdateField(Fieldname, Fieldvalue);
                }
            }

        }

        /// <summary>
        /// Replaces the current fields as a side effect; the returned text has upper-cased names,
        /// typed values reformatted and empty or unparsed entries dropped.
        /// </summary>
        public string CleanupUserFields(string Userfields)  // used in tools/externalfile editor
        {
            LoadUserfields(Userfields);
            return RawUserfields;



        }
        /// <summary>
        /// Returns true whenever the name was absent, even if an empty value means UpdateField adds
        /// nothing.
        /// </summary>
        public bool UpdateFieldIfNotExist(string Fieldname, string Fieldvalue)
        {
            Fieldname = Fieldname.Trim().ToUpper();
            Fieldvalue = Fieldvalue.Trim();

            Field currentField;
            if (!UserFieldsData.TryGetValue(Fieldname, out currentField))
            {
                UpdateField(Fieldname, Fieldvalue);
                return true;
            }
            return false;
        }

        public void UpdateField(string Fieldname, string Fieldvalue)
        {

            Fieldname = Fieldname.ToUpper();  // debolification is done on tools::externalfile editor
            Fieldname = Fieldname.Deb(' ');
            Fieldvalue = Fieldvalue.Trim();

            Field currentField;
            bool alreadyDefined = UserFieldsData.TryGetValue(Fieldname, out currentField);

            // An empty value deletes the field, so it also drops out of the packed string.
            if (string.IsNullOrWhiteSpace(Fieldvalue))
            {
                if (alreadyDefined) UserFieldsData.Remove(Fieldname);
                return;
            }

            // Needed because changing an existing Field in place below raises no dictionary event.
            Changed(null, null);   // regenerate raw userfields value

            Fieldname = Fieldname.ToUpper();

            if (!alreadyDefined)
            {
                // A new field starts with the raw text and a null Value, and is added to the
                // dictionary only after its type handling.
                currentField = new Field { Name = Fieldname, StringRepresentation = Fieldvalue };
            }

            // Definitions are keyed by the upper-cased field name, as the lookup upper-cases the
            // name, so a field defined in mixed case is found too.
            UserDefinedFieldInfo ft = GetLOGicFieldInfo(Fieldname);
            if (ft != null)
            {
                currentField.Enabled = ft.Enabled;
                currentField.Type = ft.Type;

                // When a parse fails the field keeps what it had: for a new field that is the raw
                // text with a null Value, for an existing field its previous value.
                switch (currentField.Type)
                {
                    case "C":   // stored in string format below
                        break;

                    case "F":
                        Double dVal;
                        if (Double.TryParse(Fieldvalue, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out dVal))
                        {
                            currentField.Value = dVal;
                            // The number is read and written back with a dot in every culture, so
                            // the record reads the same anywhere. For example, "1.50" becomes "1.5".
                            currentField.StringRepresentation = dVal.ToString(CultureInfo.InvariantCulture);
                        }
                        break;
                    case "I":
                        int iVal;
                        if (Int32.TryParse(Fieldvalue, out iVal))
                        {
                            currentField.Value = iVal;
                            currentField.StringRepresentation = iVal.ToString();
                        }
                        break;

                    case "D":
                        DateTime dt;
                        if (DateTime.TryParseExact(Fieldvalue, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
                        {
                            currentField.Value = dt;
                            currentField.StringRepresentation = Fieldvalue;
                        }
                        break;

                    case "L":
                        // Only an exact "Y" or "T" counts as true; anything else, such as "yes",
                        // becomes false with an empty representation, so the packed string omits
                        // it.
                        if (Fieldvalue == "Y" || Fieldvalue == "T")
                        {
                            currentField.Value = true;
                            currentField.StringRepresentation = "Y";
                        }
                        else
                        {
                            currentField.Value = false;
                            currentField.StringRepresentation = "";
                        }
                        break;
                }

                // Text fields are finished after the switch so the definition's Upshift flag can
                // apply; "abc" with Upshift set is stored as "ABC".
                if (currentField.Type == "C")
                {
                    // do upshift based on config
                    if (ft.Upshift)
                    {
                        Fieldvalue = Fieldvalue.ToUpper();
                    }
                    currentField.Value = Fieldvalue;
                    currentField.StringRepresentation = Fieldvalue;
                }

            }
            else
            {
                // A name with no definition is kept as text exactly as given, with no upshift and
                // Enabled left null.
                currentField.Type = "C";
                currentField.Value = Fieldvalue;
                currentField.StringRepresentation = Fieldvalue;
            }



            if (!alreadyDefined)
            {
                UserFieldsData.Add(Fieldname, currentField);
            }
        }


        /// <summary>
        /// Returns an empty Field instead of null, so callers check Name for null, as RenameField
        /// does.
        /// </summary>
        public Field GetField(string Fieldname)
        {
            Fieldname = Fieldname.Trim().ToUpper();
            Field result;
            if (!UserFieldsData.TryGetValue(Fieldname, out result)) return new Field();
            return result;
        }

        /// <summary>
        /// Fails if From is missing or To already exists. The text is reparsed under To's
        /// definition, then From is deleted by passing an empty value; for example renaming COUNT
        /// "5" to NOTE gives NOTE "5" as text when NOTE is defined as text.
        /// </summary>
        public bool RenameField(string From, string To)
        {
            Field currentField = GetField(From);
            if (currentField.Name == null) return false;
            if (GetField(To).Name != null) return false;  // can't rename to a name that already exists
            UpdateField(To, currentField.StringRepresentation);
            UpdateField(From, "");
            return true;
        }
    }
}
