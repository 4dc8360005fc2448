/*
 * Holds shared conversion factors for distance units and for turning degrees into radians.
 */
namespace LANNONOR
{
    using System;

    internal class Constants
    {
        public static double KM_PER_MI = 1.60933;
        public static double METERS_PER_FT = 0.3048;
        public static double MPH_PER_KNOT = 1.150779448;
        public static double KM_PER_KNOT = 1.852;
        /// <summary>
        /// Multiplying degrees by this gives radians, e.g. 90 gives pi/2.
        /// </summary>
        public const double RadPerDeg = Math.PI / 180.0;
    }
}
