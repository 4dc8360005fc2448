using System;
using System.IO;
using System.Text.RegularExpressions;

namespace LANNONOR.UtilFunctions.HamFunctions.ADIF
{
	// The ADIFFile class contains stream reader methods to navigate a Adif-formatted string variable. Note that an Adif file/stream shouldn't really have
	// more than one header, but this class will detect and hold the last header block, and return it later

	public class ADIFFile
	{
		// Private Stuff

		private String _adifText = null;
		/// <summary>
		/// Null until an open fails; holds the exception message from the last Open.
		/// </summary>
		private String _errorMessage = null;
		private String _fileName = null;
		private String _header = null;
		private ADIFRecord _headerFields = null;
		/// <summary>
		/// Read position into AdifText; GetNextRecord advances it past each "&lt;EOR&gt;".
		/// </summary>
		private int startPtr;

		// Public Properties

		// Getter to return the entire Adif-formatted text
		// Setter will locate the header
		public String AdifText
		{
			get
			{
				return _adifText;
			}

			set
			{
				_adifText = value;

				// Case-insensitive search for the end-of-header marker; text before it becomes the
				// header and reading starts just past it.
				startPtr = _adifText.IndexOf("<EOH>", StringComparison.InvariantCultureIgnoreCase);

				if (startPtr > -1)
				{
					_header = AdifText.Substring(0, startPtr);
					// Skip the five characters of "<EOH>" so the first record begins after the
					// marker.
					startPtr = startPtr + 5;
				}

				else
					startPtr = 0;
			}
		}

		// Getter for errors found during open or read

		public String ErrorMessage
		{
			get
			{
				return _errorMessage;
			}
		}

		// Look for all EOR's (case insensitive) return number

		public int RecordCount
		{
			get
			{
				// Counts every end-of-record marker in the whole text, not only those after the
				// current read position.
				return Regex.Matches(AdifText, @"(?i)<eor>").Count;
			}
		}

		// Return opened FileName
		public String FileName
		{
			get
			{
				return _fileName;
			}
		}

		// Return last found header

		public String Header
		{
			get
			{
				return _header;
			}
		}

		// Return fields in header, if no header, return empty ADIFRecord

		public ADIFRecord HeaderFields
		{
			get
			{
				// Parsed once and cached; a later Open or AdifText assignment does not clear this
				// cache.
				if (_headerFields == null)
				{
					_headerFields = new ADIFRecord();

					if (Header != null)
						_headerFields.ImportRecord(Header);
				}

				return _headerFields;
			}
		}

		// Contructors
		public ADIFFile(String FileName = null)
		{
			if (!String.IsNullOrWhiteSpace(FileName))
			{
				Open(FileName);
			}
		}

		public ADIFFile()
		{
		}

		// Open file named, return true if no problems otherwise false, look for error message on failure

		public bool Open(String fileName)
		{
			StreamReader r = null;

			// Reset state so nothing from an earlier file remains if this open fails.
			_errorMessage = null;
			_fileName = null;
			_header = null;

			// Read the entire file into the class

			try
			{
				using (r = new StreamReader(fileName))
				{
					// Assigning through the property also locates the header and sets startPtr.
					AdifText = r.ReadToEnd();
				}
			}

			catch (Exception e)
			{
				// Failure is reported through ErrorMessage instead of being thrown to the caller.
				_errorMessage = e.Message;
			}

			// Open succeeded or failed set filename
			_fileName = fileName;

			// If open failed exit here
			if (r == null)
				return false;

			// Open succeeded continue, locate header if any
			startPtr = AdifText.IndexOf("<EOH>", StringComparison.InvariantCultureIgnoreCase);

			if (startPtr > -1)
			{
				_header = AdifText.Substring(0, startPtr);
				startPtr = startPtr + 5;
			}

			else
				startPtr = 0;

			return true;
		}

		// Return a string to caller containing all field info minus the <EOR> at the end

		public String GetNextRecord()
		{
			// Searches from startPtr, so each call returns the next record; a search with no match
			// ends the sequence.
			int delimpos = AdifText.IndexOf("<EOR>", startPtr, StringComparison.InvariantCultureIgnoreCase);

			// If nothing, return null, conversion done

			if (delimpos == -1)
				return null;

			// Return record, but don't return <EOR>, reset startPtr to look for next record

			String rec = AdifText.Substring(startPtr, delimpos - startPtr);

			// Move past the five-character "<EOR>" so the next search starts after it; for example
			// a marker at 120 leaves startPtr at 125.
			startPtr = delimpos + 5;

			return rec;
		}
	}
}
