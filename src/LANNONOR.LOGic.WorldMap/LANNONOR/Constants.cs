namespace LANNONOR
{
	class Constants
	{
		/// <summary>
		/// Multiply degrees by this to get radians, e.g. 90 * RadPerDeg is about 1.5708.
		/// </summary>
		public const double RadPerDeg = .017453292519943295; // Number of radians per degree

		//Constants -Used in candidate value calcs
		public static double KM_PER_MI = 1.60933; //Kilometers per mile 
		/// <summary>
		/// Multiply feet by this to get meters, so 1000 ft is 304.8 m.
		/// </summary>
		public static double METERS_PER_FT = .3048; //Meters per foot 
		public static double MPH_PER_KNOT = 1.150779448; //MPH per knot 
		public static double KM_PER_KNOT = 1.852; //KM per knot 
	}
}
