using System;

// This is a field containing the Adif human readable fields that are within an Adif record

namespace LANNONOR.UtilFunctions.HamFunctions.ADIF
{
	// Field information from a deblocked line of Adif.  StringRepresentation is the string equivalent of the Adif, with no conversion types ie: '20080101' (date type)

	public class Field
	{
		// These properties must be initialized by caller before being written to FieldList property
		public String Name
		{
			// Stored uppercase when set through ADIFRecord.Update, Rename or parsing.
			get;
			set;
		}

		public object Value
		{
			get;
			set;
		}

		/// <summary>
		/// Single-letter type code such as C, N, D or L; C is assumed when the tag has none.
		/// </summary>
		public String Type   // Character, Number, Date, Logical
		{
			get;
			set;
		}

		// Sometimes Value is different than StringRepresentation such as a Date or Logical field types
		public String StringRepresentation
		{
			get;
			set;
		}

		/// <summary>
		/// Character count of StringRepresentation, written into the tag on export.
		/// </summary>
		public int Length
		{
			get;
			set;
		}

		// Default Constructor in case Collections need this form
		public Field()
		{
		}
	}
}
