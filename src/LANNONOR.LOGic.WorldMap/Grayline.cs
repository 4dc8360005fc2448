/*
 * Computes the sun's position and the day/night terminator (gray line) from a UTC time. The sun's
 * latitude comes from a simple sine model and its longitude from a 15°-per-hour model. GrayLine
 * samples the terminator as 3600 points: it passes the sun position to a CalcGrayLineCoord, which
 * precomputes the northern and southern turning latitudes, then steps an angle through four
 * quarters. LatLon is the plain value pair that both classes return.
 */
using System;

namespace LANNONOR.LOGic.WorldMap
{
  public class Grayline
  {
    double latitudeSun;
    double longitudeSun;
    private DateTime _UTC;
    private double _lat;
    private double _lon;
    LatLon _sunLatLon;
    public DateTime UTC { get => _UTC; set => _UTC = value; }
    public double Lat { get => _lat; set => _lat = value; }
    public double Lon { get => _lon; set => _lon = value; }
    /// <summary>
    /// -360 / 24 is integer division and gives exactly -15, so the sun moves 15° west per UTC hour:
    /// 00:00 gives 180, 12:00 gives 0 and 18:00 gives -90.
    /// </summary>
    public double sunLon { get => -360 / 24 * ((UTC.Hour * 60 * 60 + UTC.Minute * 60 + UTC.Second) / 3600.0 ) + 180; }

    public double sunLat
    {
      get
      {
        TimeSpan simpleDate = UTC - new System.DateTime(UTC.Year, 1, 1);
        // Sine model with a 23° amplitude and a 365-day period that crosses zero 80 days after 1
        // January; for example, 171.25 days in gives sin(π/2), so 23°.
        return 23 * Math.Sin(((simpleDate.TotalDays - 80) * Math.PI / 182.5));
      }
    }

    /// <summary>
    /// Fills the cached struct and returns it by value, so changing the returned LatLon leaves this
    /// object unchanged.
    /// </summary>
    public LatLon SunLatLon
    {
      get
      {
        _sunLatLon.Lat = sunLat;
        _sunLatLon.Lon = sunLon;
        return _sunLatLon;
      }
    }
    
    public Grayline( DateTime when)
    {
      _UTC = when;
    }

    public Grayline()
    {
      _UTC = System.DateTime.UtcNow;
    }

    public LatLon[] GrayLine()
    {
      double Angle;
      int NumOfPoints;
      double AngleStep;
      LatLon[] LatLonArr;
      int Index;

      latitudeSun = sunLat;
      longitudeSun = sunLon;
      if (longitudeSun> 180)
      {
        longitudeSun -= 360;
      }
      NumOfPoints = 3600;
      AngleStep = 360.0  / NumOfPoints;
      LatLonArr = new LatLon[NumOfPoints];
      Index = 0;
      CalcGrayLineCoord calcGrayLineCoord = new CalcGrayLineCoord(latitudeSun, longitudeSun);
      // Angles run 0.1, 0.2, … up to about 360 in 0.1° steps, one angle per array slot.
      Angle = 0.1;
      
      while (Index < NumOfPoints)
      {
        LatLonArr[Index] = calcGrayLineCoord.Calc(Angle);
        ++Index;
        Angle += AngleStep;
      }
      return LatLonArr;
    }
    public class CalcGrayLineCoord
    {
      double latitudeSun;
      double longitudeSun;
      private double northLatitude;
      private double southLatitude;
      public CalcGrayLineCoord(double latSun, double lonSun)
      {
        latitudeSun = latSun;
        longitudeSun = lonSun;
        // The turning latitudes lie 90° from the sun, and any value past a pole folds back; a sun
        // at 20° gives 110, folded to 70 north, and -70 south.
        northLatitude = latitudeSun + 90;
        southLatitude = latitudeSun - 90;
        if (northLatitude > 90)
        {
          northLatitude = 180 - northLatitude;
        }
        if (southLatitude < -90)
        {
          southLatitude = - (180 + southLatitude);
        }
      }

      /// <summary>
      /// Quarter 1 climbs from latitude 0 to northLatitude, quarter 2 returns to 0, quarter 3
      /// descends to southLatitude and quarter 4 returns to 0. Each longitude comes from cos H =
      /// -tan(lat)·tan(sun lat), taken east of the sun in quarters 1 and 4 and west in quarters 2
      /// and 3. Longitudes are not wrapped into ±180.
      /// </summary>
      public LatLon Calc(double Angle)
      {
        double cosValue;
        LatLon result;
        result = new LatLon();
        if (Angle <= 90)
        {
          result.Lat = northLatitude / 90 * Angle;
          cosValue = -Math.Tan(result.Lat / 180 * Math.PI)
            * Math.Tan((latitudeSun / 180 * Math.PI));
          // With a sun latitude of 20° and Angle 45, Lat is 35 and cosValue is about -0.255, so
          // Lon is about 104.8° plus the sun's longitude.
          result.Lon = Math.Acos(cosValue) / Math.PI * 180 + longitudeSun;
        }
        else if (Angle <= 180)
        {
          result.Lat = northLatitude - northLatitude / 90 * (Angle - 90);
          cosValue = -Math.Tan(result.Lat /180 * Math.PI) * Math.Tan(latitudeSun/180 * Math.PI);
          result.Lon = -Math.Acos(cosValue) / Math.PI * 180 + longitudeSun;
        }
        else if (Angle <= 270)
        {
          result.Lat = southLatitude / 90 * (Angle - 180.0);
          cosValue = -Math.Tan(result.Lat / 180 * Math.PI) * Math.Tan(latitudeSun / 180 * Math.PI);
          result.Lon = -Math.Acos(cosValue) / Math.PI * 180 + longitudeSun;
        }
        else
        {
          result.Lat = southLatitude + southLatitude / 90 * ( 270.0 - Angle);
          cosValue = -Math.Tan(result.Lat / 180.0 * Math.PI)
            * Math.Tan(latitudeSun/180 * Math.PI);
          result.Lon = Math.Acos(cosValue) / Math.PI * 180 + longitudeSun;
        }
        return result;
      }
    }
  }

  public struct LatLon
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
