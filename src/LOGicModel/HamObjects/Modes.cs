/*
 * Caches all mode rows when DataSource is set and maps an actual mode name to the mode string used
 * for the rig. DataSource must be set before any lookup.
 */
using LANNONOR.UtilFunctions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace LOGicModel.HamObjects
{
    public class Modes
    {
        private List<Mode> ModesList;

        private string _dataSource;
        public string DataSource { 
            get { return _dataSource; }
            set
            {
                _dataSource = value;
                using (var Entity = new LOGicEntities(GetConnectionString.DataSource(value)))
                {
                    try
                    {
                        ModesList = Entity.Modes.ToList();
                    }
                    catch (Exception ex)
                    {
                        throw new Exception(ex.ExpandExceptionToMessage());
                    }
                }
                
            }
        }

        public Mode GetByActualMode(string ActualMode)
        {
            // Trims the argument but not the stored Actualmode and compares case-sensitively. The
            // first matching row wins.
            return ModesList.FirstOrDefault(x => x.Actualmode == ActualMode.Trim());
        }

        /// <summary>
        /// Falls back to the trimmed input when no row matches or its Rigmode is blank, e.g. "FT8 "
        /// with no row gives "FT8".
        /// </summary>
        public string GetRigModeFromActualMode(string ActualMode)
        {
            var m = GetByActualMode(ActualMode);

            if (m == null)
                return ActualMode.Trim();

            if (String.IsNullOrWhiteSpace(m.Rigmode))
                return ActualMode.Trim();

            return m.Rigmode.Trim();
        }
    }
}
