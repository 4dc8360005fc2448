/*
 * Pairs a latitude and a longitude in degrees, as returned by destination calculations.
 */
namespace LANNONOR.LOGic
{
    public class LatLon
    {
        public double Lat;
        public double Lon;

        public LatLon(double latitude, double longitude)
        {
            Lat = latitude;
            Lon = longitude;
        }
    }
}
