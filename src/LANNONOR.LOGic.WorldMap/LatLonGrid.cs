/*
 * Builds arrays of 360 latitude/longitude points that trace one parallel or one meridian, at a
 * fixed spacing.
 */
namespace LANNONOR.LOGic.WorldMap
{
    internal class LatLonGrid
    {
        const int nodes = 360;

        public static LatLon[] LatLine(double lat)
        {
            LatLon[] latlon = new LatLon[nodes];
            double lon = 0;
            // Longitude starts at 0 and steps one degree, so the last point is 359 and 0 is not
            // repeated at the end.
            double increment = 1; // 360/nodes

            for (int i = 0; i < nodes; i++)
            {
                latlon[i].Lat = lat;
                latlon[i].Lon = lon;
                lon = lon + increment;
            }

            return latlon;
        }

        public static LatLon[] LonLine(double lon)
        {
            LatLon[] latlon = new LatLon[nodes];
            double lat = -90;
            // Latitude starts at -90 and steps half a degree, so the last point is 89.5 and the
            // north pole itself is never reached.
            double increment = 0.5; // 180/nodes

            for (int i = 0; i < nodes; i++)
            {
                latlon[i].Lat = lat;
                latlon[i].Lon = lon;
                lat = lat + increment;
            }

            return latlon;
        }
    }
}
