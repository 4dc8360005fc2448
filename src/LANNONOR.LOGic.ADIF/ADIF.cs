using System;
using System.Collections.Generic;
using System.Linq;
using LANNONOR.UtilFunctions;

namespace LANNONOR.LOGic.ADIF
{

public class ADIF 
{
	public class FieldInfo
	{
		public string Name { get; set; }
		public string ADIFName { get; set; }
		public bool User { get; set; }
		public string Type { get; set; }
		public bool Upshift { get; set; }
		public bool Import { get; set; }
		public bool Export { get; set; }
		public decimal DXCCState { get; set; }
	}
	
	private Dictionary<string, FieldInfo> FieldsTable = new Dictionary<string, FieldInfo>();
	/// <summary>
	/// Maps each ADIF name to its field names in query order; a field with a blank ADIF name is
	/// filed under its own name.
	/// </summary>
	private Dictionary<string, string[]> ADIFTable = new Dictionary<string, string[]>();
	
	private string _dataSource;
	public string DataSource 
	{
		get { return _dataSource; }
		set
		{
			_dataSource = value;
			// Clearing first makes a reload replace the tables rather than merge into them.
			FieldsTable.Clear();
			ADIFTable.Clear();
			try
			{
				using(var db = new LOGicModel.LOGicEntities(LOGicModel.GetConnectionString.DataSource(_dataSource)))
				{
					var fields = ((from x in db.Logfields.AsNoTracking() where x.Import || x.Export select x)
									.ToList()
									.Where(x => string.IsNullOrWhiteSpace(x.Calcfldex))
									.Select(x => new 
									{ 
										x.Field_Name, 
										ADIFName = string.IsNullOrWhiteSpace(x.Adif_Name) ? x.Field_Name : x.Adif_Name,
										x.User,
										Type = ((x.Field_Type == "I") || (x.Field_Type == "F")) ? "N" : x.Field_Type,
										x.Upshift,
										x.Import,
										x.Export,
										x.DXCCState
									})
								);
					foreach(var x in fields)
					{
						var field = new FieldInfo
						{
							Name = x.Field_Name,
							ADIFName = x.ADIFName,
							User = x.User,
							Type = x.Type,
							Upshift = x.Upshift,
							Import = x.Import,
							Export = x.Export,
							DXCCState = x.DXCCState
						};
						// Add throws on a duplicate field name, which the catch below rethrows.
						FieldsTable.Add(field.Name, field);
						if (ADIFTable.ContainsKey(x.ADIFName))
						{
							var list = ADIFTable[x.ADIFName].ToList();
							list.Add(field.Name);
							ADIFTable[x.ADIFName] = list.ToArray();
						}
						else
						{
							ADIFTable.Add(x.ADIFName, new string[] { field.Name });
						}
					}
				}
			}
			catch(Exception e)
			{
				// The new exception carries only the message; the original is not attached as
				// inner exception.
				throw new Exception(e.WalkExceptionMessages());
			}
			
		}
	}	
	
	public FieldInfo GetLOGicAdifFieldInfo(string AdifName, int DXCCCode)
	{
		//Returns the appropriate FieldInfo for an AdifName based on DXCCCode Mappings
		//If 1 to 1 mapping then uses this
		if(!ADIFTable.ContainsKey(AdifName)) return null;
		var logicFields = new List<FieldInfo>();
		var ImportCount = 0;
		foreach(var field in ADIFTable[AdifName])
		{
			if (FieldsTable[field].Import)
			{	
				logicFields.Add(FieldsTable[field]);
				ImportCount++;
			}
		}	
		// With one importable field, the DXCC code is ignored. With two, code 0 gives null, code 6
		// gives the field whose DXCCState is 6, and SingleOrDefault throws if both match.
		if (ImportCount == 1) return logicFields[0];
		if (DXCCCode == 0) return null;
		return logicFields.SingleOrDefault(x => x.DXCCState == DXCCCode);
	}
	
	public FieldInfo GetLOGicFieldInfo(string Name)
	{
		if (!FieldsTable.ContainsKey(Name)) return null;
		// Fields not marked for export are reported as absent.
		if (!FieldsTable[Name].Export) return null;
		return FieldsTable[Name];
	}
}
}
