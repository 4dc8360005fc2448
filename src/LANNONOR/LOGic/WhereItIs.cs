using System;
using System.Runtime.InteropServices;

namespace LANNONOR.LOGic
{
    [ClassInterface(ClassInterfaceType.AutoDual),
     Guid("4C7FE251-5E29-4587-BCF5-D6D17742D69A")]
    public class WhereItIs
    {
		private double _LatHere;
		private double _LonHere;
		private double _LatThere;
		private double _LonThere;

        public double DXMiles;
        public double DXKm { get { return DXMiles * Constants.KM_PER_MI; } }
        /// <summary>
        /// Miles divided by statute miles per knot gives nautical miles; 115.0779 mi gives 100 nm.
        /// </summary>
        public double DXNauticalMiles { get { return DXMiles / Constants.MPH_PER_KNOT; } }
        public double Bearing;

        /// <summary>
        /// Each setter keeps the matching radians field in step; writing the public radians field
        /// directly bypasses the degree value.
        /// </summary>
        public double LatHere
        {
            get { return _LatHere; }
            set
            {
				_LatHere = value;
				LatHereRadians = _LatHere * Constants.RadPerDeg;
			}
        }

        public double LonHere
        {
            get { return _LonHere; }
            set
            {
				_LonHere = value;
				LonHereRadians = _LonHere * Constants.RadPerDeg;
			}
        }
		public double LatThere
		{
			get { return _LatThere; }
			set
			{
				_LatThere = value;
				LatThereRadians = _LatThere * Constants.RadPerDeg;
			}
		}

		public double LonThere
		{
			get { return _LonThere; }
			set
			{
				_LonThere = value;
				LonThereRadians = _LonThere * Constants.RadPerDeg;
			}
		}

		public double LatHereRadians;
        public double LonHereRadians;
        public double LatThereRadians;
        public double LonThereRadians;

		public WhereItIs() {}

		public WhereItIs(double LatH, double LonH)
		{
			LatHere = LatH;
			LonHere = LonH;
		}

		public WhereItIs(LatLon LL)
		{
			LatHere = LL.Lat;
			LonHere = LL.Lon;
		}

		public string Cardinal
        {
            get
            {
                string[] cards = { "N", "NE", "E", "SE", "S", "SW", "W", "NW", "N" };
                // Bearing 0..360 is scaled onto 8 sectors and shifted half a sector so each name
                // covers ±22.5°; e.g. 350° gives 8.28, index 8, the second "N" entry that wraps
                // north. A bearing of 360 or more would index past the array.
                double card = (Bearing / 360.0) * (cards.Length - 1) + 0.5;
                return cards[(int)card];
            }
        }

        public string Cardinal16
        {
            get
            {
                string[] cards = { "N", "NNE", "NE", "ENE", "E", "ESE", "SE", "SSE", "S", "SSW", "SW", "WSW", "W", "WNW", "NW", "NNW", "N" };
                // Same rounding with 16 sectors of 22.5°: 10° gives 0.94, index 0 "N"; 12° gives
                // 1.03, "NNE".
                double card = (Bearing / 360.0) * (cards.Length - 1) + 0.5;
                return cards[(int)card];
            }
        }

		/// <summary>
		/// Keeps the home point and recomputes distance and bearing to the new target, so
		/// LatHere/LonHere must already be set.
		/// </summary>
		public void SetCoords(double latT, double lonT)
        {
            LatThere = latT;
            LonThere = lonT;
            CalcDX();
            CalcBearing();
        }

		/// <summary>
		/// Hidden from COM because COM clients cannot tell overloads apart by signature.
		/// </summary>
		[ComVisible(false)]
		public void SetCoords(double latH, double lonH, double latT, double lonT)
		{
			LatHere = latH;
			LonHere = lonH;
			LatThere = latT;
            LonThere = lonT;
            CalcDX();
            CalcBearing();
		}

		public void CalcDX()
        {
            double lat1 = LatHereRadians;
            double lat2 = LatThereRadians;
            double dlon = (LonThereRadians - LonHereRadians);
            // Spherical law of cosines with an earth radius of 3959 miles; identical points give
            // Acos(1), so 0. Rounding can push the argument just past 1 (or -1 for antipodes), so it
            // is held to [-1, 1], where Acos gives no NaN.
            DXMiles = Math.Acos(Math.Max(-1.0, Math.Min(1.0, Math.Sin(lat1) * Math.Sin(lat2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Cos(dlon)))) * 3959.0;
        }

        public void CalcBearing()
        {
            // Initial bearing from the first point to the second:
            // formula:	θ = atan2( sin Δλ * cos φ2 , cos φ1 * sin φ2 − sin φ1 * cos φ2 * cos Δλ )
            // where φ is latitude, λ is longitude; angles are in radians.
            // atan2 returns -180° ... +180°, so negative results are normalised with (θ+360) % 360.

            double dlon = LonThereRadians - LonHereRadians;
            double y = Math.Sin(dlon) * Math.Cos(LatThereRadians);
            double x = Math.Cos(LatHereRadians) * Math.Sin(LatThereRadians) - Math.Sin(LatHereRadians) * Math.Cos(LatThereRadians) * Math.Cos(dlon);
            double brng = Math.Atan2(y, x) / Constants.RadPerDeg;

            // Only negative results need shifting; atan2 never returns more than 180°, so
            // positives are already in range.
            if (brng < 0)
            {
                brng = (brng + 360) % 360;
            }

            Bearing = brng;
        }

        /// <summary>
        /// Bearing from the target back to home; on a sphere this is not Bearing+180, unlike
        /// ReverseBearing.
        /// </summary>
        public double ReturnBearing()
        {
            // formula:	θ = atan2( sin Δλ * cos φ2 , cos φ1 * sin φ2 − sin φ1 * cos φ2 * cos Δλ )

             double dlon = LonHereRadians - LonThereRadians;
             double y =  Math.Sin(dlon) * Math.Cos(LatHereRadians);
             double x =  Math.Cos(LatThereRadians) * Math.Sin(LatHereRadians) - Math.Sin(LatThereRadians) * Math.Cos(LatHereRadians) * Math.Cos(dlon);
             double brng = Math.Atan2(y, x) / Constants.RadPerDeg;

            if (brng < 0)
            {
                brng = (brng + 360) % 360;
            }

            return brng;
        }

        public double ReverseBearing(double Deg)
        {
            return mod(Deg + 180.0, 360);
        }

        /// <summary>
        /// C# % keeps the dividend's sign, so negatives are shifted up; mod(-90, 360) gives 270.
        /// </summary>
        private double mod(double x, double m){
            double r = x%m;
            return r<0 ? r+m : r;
        }

        /// <summary>
        /// Calculated DEST latitude and longitude based on the LatHere, LonHere, DestBearing and DestDxKm as a LatLon object.
        /// </summary>
        /// <param name="DestBearing">the bearing of travel.</param>
        /// <param name="DestDxKm">the distance traveled in Km.</param>
        /// <returns>the destination coordinates in a LatLon object</returns>
        public LatLon LatLonAtDestination(double DestBearing, double DestDxKm)
        {
            // formula:	φ2 = asin( sin φ1 ⋅ cos δ + cos φ1 ⋅ sin δ ⋅ cos θ )
            //          λ2 = λ1 + atan2( sin θ ⋅ sin δ ⋅ cos φ1, cos δ − sin φ1 ⋅ sin φ2 )
            //          where    φ is latitude, λ is longitude, θ is the bearing (clockwise from north), 
            //          δ is the angular distance d/R; d being the distance travelled, R the earth’s radius; 
            // and signs matter!
            // Location of departure
            // latitude - LatHere
            // longitude - LonHere
            // Distance travelled - DestDxKm
            // Bearing of travel - DestBearing
            // radius of earth - 6371

			DestBearing = DestBearing * Constants.RadPerDeg;
			// This radius is in km, while CalcDX uses a mile radius; the two are not derived from
			// each other.
			double R = 6371.0; // km
            double d = DestDxKm / R;

            double phi2 = Math.Asin(Math.Sin(LatHereRadians) * Math.Cos(d) + Math.Cos(LatHereRadians) * Math.Sin(d) * Math.Cos(DestBearing));

            double lambda2 = LonHereRadians + Math.Atan2(Math.Sin(DestBearing) * Math.Sin(d) * Math.Cos(LatHereRadians), Math.Cos(d) - Math.Sin(LatHereRadians) * Math.Sin(phi2));

            // Longitude is not wrapped, so crossing the antimeridian can give values outside
            // -180..180.
            return new LatLon(phi2 / Constants.RadPerDeg, lambda2 / Constants.RadPerDeg);
        }


    }
}
