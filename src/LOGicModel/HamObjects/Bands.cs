/*
 * Loads every band row into memory when DataSource is set, then answers frequency lookups from
 * that list with no further database access. DataSource must be set before GetBand or GetBandName
 * is called, because the list starts out null.
 */
using LANNONOR.UtilFunctions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace LOGicModel.HamObjects
{
    public class Bands
    {
        private List<Bandmstr> BandMasterList;

        private string _dataSource;
        public string DataSource
        {
            get { return _dataSource; }
            set
            {
                // The path is stored before loading, so it stays set even if the load throws.
                _dataSource = value;
                using (var Entity = new LOGicEntities(GetConnectionString.DataSource(value)))
                {
                    try
                    {
                        BandMasterList = Entity.Bandmstrs.ToList();
                    }
                    catch (Exception ex)
                    {
                        // Any load failure becomes a new Exception whose message comes from
                        // ExpandExceptionToMessage. The original exception is not attached as
                        // inner.
                        throw new Exception(ex.ExpandExceptionToMessage());
                    }
                }
                    
            }
        }

        public Bandmstr GetBand(double Frequency)
        {
            var Bands = BandMasterList.Where(x => Frequency >= x.Freq_L && Frequency <= x.Freq_H);
            
            if (Bands.Count() == 0)
                return null;

            // Of the rows whose inclusive range contains the frequency, the one with the highest
            // lower edge wins.
            return Bands.OrderByDescending(x => x.Freq_L).First();
        }

        public string GetBandName(double Frequency)
        {
            var Band = GetBand(Frequency);
            // An unknown frequency gives an empty string, not null.
            if (Band == null)
                return "";
            return Band.Band;
        }
    }
}
