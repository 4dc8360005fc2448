using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

// ADIFRecord.cs contains an ADIFRecord that contains fields/value/attributes all about a deblocked line of Adif

namespace LANNONOR.UtilFunctions.HamFunctions.ADIF
{
	// ADIFRecord uses the Field definition to return field type, name, and value

	public class ADIFRecord
	{
		// Private stuff
		private List<Field> FieldList = new List<Field>();

		// The public stuff

		public Field[] Fields
		{
			get
			{
				// Returns a copy of the list, so adding or removing entries in the array does not
				// change the record.
				return FieldList.ToArray();
			}
		}

		// Return the count of fields stored by the record
		public int Count
		{
			get
			{
				return FieldList.Count;
			}
		}

		// Parse an Adif record string into the fields of this record, replacing any existing fields
		public void ImportRecord(String Rec)
		{
			// Clear the contents of the Record - if any
			FieldList.Clear();

			bool Continuing = true;
			Field fld;

			// Keep returning fields
			do {
				// Read the next available field
				fld = readNextField(ref Rec);

				if (fld != null)
				{
					// Zero-length fields are dropped, so a tag like <NAME:0> produces no entry.
					if (fld.Length > 0)
					{
						FieldList.Add(new Field() { Name = fld.Name, StringRepresentation = fld.StringRepresentation, Type = fld.Type, Value = fld.Value, Length = fld.Length });
					}
				}
				else
					Continuing = false;
			}
			while (Continuing);
		}

		// Return a standard Adif formatted string with setters used to update the fields
		public String ExportRecord()
		{
			StringBuilder sb = new StringBuilder();

			foreach (Field fld in FieldList)
			{
				// Each field becomes "<NAME:LEN>value " with a trailing space; no type letter and
				// no "<EOR>" are written.
				sb.Append(String.Format("<{0}:{1}>{2} ", fld.Name, fld.Length, fld.StringRepresentation));
			}

			return sb.ToString();
		}

		// Return a field
		public Field Field(String Name)
		{
			// Lookup is uppercase and trimmed; SingleOrDefault throws if two fields share a name.
			Field x = FieldList.SingleOrDefault(p => p.Name == Name.Trim().ToUpper());

			// Need dxcc valid, even if missing, otherwise, deletes from data table
			if(x == null && Name == "DXCC")
				return new Field() { Length = 1, Name = "DXCC", Type = "N", Value = 0, StringRepresentation = "0" };

			return x;
		}

		// Update a record field to stringrepresentation of supplied value, add if it doesn't exist, delete if value is empty string or null, field name always upercase
		public void Update(String Name, String Value)
		{
			// Normalise the name so it matches names stored by parsing.
			Name = Name.Trim().ToUpper();

			// If not updating then deleting the field
			if (String.IsNullOrWhiteSpace(Value))
			{
				Delete(Name);
				return;
			}

			// Find the field, if not inserting
			bool inserting = false;
			// Only StringRepresentation and Length change on an existing field; Value and Type
			// keep their parsed contents.
			Field fld = FieldList.SingleOrDefault(p => p.Name == Name);

			// If field not found, create a new field
			if (fld == null)
			{
				fld = new Field();
				inserting = true;
			}

			// Update the field
			fld.StringRepresentation = Value;
			fld.Name = Name;
			// Length is recomputed here so ExportRecord writes a matching tag; for example "59"
			// gives <RST_SENT:2>.
			fld.Length = fld.StringRepresentation.Length;

			// If inserting, add field to collection
			if (inserting)
				FieldList.Add(fld);
		}

		// Change a records name to new name field name always uppercase
		public bool Rename(String OldName, String NewName)
		{
			Field old = FieldList.SingleOrDefault(p => p.Name == OldName.Trim().ToUpper());

			// Didn't find it, bail out
			if (old == null)
				return false;

			// No check is made for an existing field with NewName, so a duplicate name can result.
			old.Name = NewName.Trim().ToUpper();

			return true;
		}

		// Delete a field from a record
		public bool Delete(String Name)
		{
			Field x = FieldList.SingleOrDefault(p => p.Name == Name.Trim().ToUpper());

			if (x == null)
				return false;

			FieldList.Remove(x);

			return true;
		}

		// readNextField is called by other methods and contains an unparsed line from Adif file, fields will always have no real returns in them and be one line
		// however a return/browse by calling program might affect that assumption, this method returns the next field found in the Adif line
		// Fields are returned without the <> markers.  Conversions are: 'C' to string, 'D' to DateTime, 'N' to double, and 'L' to bool
		private Field readNextField(ref String Rec)
		{
			int Length;
			String lftype = null;
			String lfname = null;
			object lfvalue = null;
			String lfchars;

			// Pick the string up to < assume nothing
			if (returnTo(ref Rec, '<')?.Trim() == null)
				return null;

			// Grab labeled length up to colon, don't add the Label<Length part to the string...
			lfname = returnTo(ref Rec, ':')?.Trim().ToUpper();

			// A missing colon ends parsing, so the rest of the record is ignored.
			if (lfname == null)
				return null;

			// Parse the length and type to the end of tag
			lftype = returnTo(ref Rec, '>');

			// Default type is character
			String AdifType = null;

			// There may not be a type character (use default type 'C')
			if (lftype.IndexOf(':') > -1)
			{
				// Parse the length part up to : if not a number, error...
				if (!int.TryParse(returnTo(ref lftype, ':'), out Length))
					return null;

				// The rest of the tag is the type
				AdifType = lftype?.ToUpper();
			}

			else
			{	// No type character - must be 'C'
				AdifType = "C";

				// Convert Adif character length to integer and fail if not numeric
				if (!int.TryParse(lftype, out Length))
					return null;
			}

			// Parse the value, return to the length showing in the tag <QSO_DATE:8> for instance
			lfchars = returnTo(ref Rec, Length);

			// Convert based on lftype string...
			switch (AdifType)
			{
				// Return a string value, includes tok<char>type like <MODE:3>SSB
				case "C":
					lfvalue = lfchars;		// Just pass it along
					break;

				// Return a double based on Adif line, <RST_SENT:2>59
				case "N":
					double n;
					// An unparsable number leaves Value null while StringRepresentation keeps the
					// raw text.
					if (Double.TryParse(lfchars, out n))
						lfvalue = n;

					break;
				// Return a DateTime based on Adif line, item in this format (YYYYMMDD) <QSO_DATE:8:d>20080802
				case "D":
					DateTime dateValue;
					string sDate = lfchars;

					// Only YYYYMMDD is accepted, for example 20080802; any other form leaves Value
					// null.
					if (DateTime.TryParseExact(sDate, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dateValue))
						lfvalue = dateValue;

					break;

				// Return a boolean based on Adif line

				case "L":
					// True only when the first non-blank character is Y or y.
					lfvalue = lfchars.Trim().ToUpper().StartsWith("Y", StringComparison.Ordinal);
					break;

				// Unsupported type found, skip it but will return
				default:
					break;
			}

			// Return the value as we interpret it, also return string incase value not what we passed on (ie: date is YYYYMMDD, STRING has YYYY-MM-DD)
			return new Field() { Name = lfname, Value = lfvalue, Type = AdifType, StringRepresentation = lfchars, Length = Length };
		}

		// Helper function, pick up part of a string to a delimiter and redefine the original string after removing part before the delimiter
		// Return null if delimiter not found
		// Delimiters should always be there - they aren't, try to free form, so falls apart pretty quick...

		private String returnTo(ref String str, char delim)
		{
			// Look for the delimiter
			int r = str.IndexOf(delim);

			// The string is left unchanged when the delimiter is missing.
			if (r == -1)
				return null;

			// Delimiter found, get all before delimiter
			String part = str.Substring(0, r);

			// Copy the string to a local and skip the delimiter
			str = str.Substring(r + 1);

			// Return what we found
			return part;
		}

		// Helper function, pick up part of a string to a length and redefine the original string after removing part before the length
		// Return "" if length exceeds string, conversion of adif is exceeded by data in Adif record length, string values passed in to return error
		// back to calling function to skip the bad Adif and continue the conversion if possible.

		private String returnTo(ref String str, int len)
		{
			// Can we pick up tha char specified?
			if (str.Length < len)
			{
				// Too few characters left: empties the string so the next read finds no "<" and
				// parsing stops.
				str = "";
				return str;
			}

			String part = str.Substring(0, len);

			str = str.Substring(len);

			return part;
		}
	}
}
