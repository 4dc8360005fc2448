/*
 * Holds the world map's settings, with defaults set by field initializers: display switches, home
 * location, colors, line weights and spot limits. The form constructor sets the configuration file
 * name and then calls ReadKeysFromConfig on the LANNONORConfig base, while the parameterless
 * constructor keeps only the defaults. Setting MaxDx also updates the owning form's map scale.
 */
using System.Drawing;
using LANNONOR.Config;

namespace LANNONOR.LOGic.WorldMap
{
  public class MapConfig : LANNONORConfig
  {
    public bool SetRotor;
    public bool SetRig;
    public bool DrawRivers;
    public bool DrawLatLonLines;
    public bool DrawEquator;
    public bool ShowCurrentBandOnly;
    public bool DXInKM;
    public double LatHere = 33.0;
    public double LonHere = -84.179;
    /// <summary>
    /// Half the earth's circumference in miles, the farthest possible distance.
    /// </summary>
    float _MaxDx = (float)Constants.MAX_RADIUS;
    public bool DrawSun = true;

    /// <summary>
    /// Colors are ARGB with alpha first, so 100 here gives a partly transparent gray, and the 30 in
    /// grayLineFillColor gives a light shading.
    /// </summary>
    public Color EquatorPrimeColor = Color.FromArgb(100, 96, 96, 96);
    public int EquatorPrimeWeight = 2;
    public Color LatLonColor = Color.FromArgb(100, 96, 96, 96);
    public int LatLonWeight = 1;
    public Color grayLineFillColor = Color.FromArgb(30, 0, 0, 0);
    public string Projection = "A";
    public Color landFillColor = Color.FromArgb(255, 0, 130, 0);
    public Color countryBorderColor = Color.FromArgb(255, 64, 64, 64);
    public Color stateBorderColor = Color.FromArgb(28, 0, 0, 0);
    public Color waterFillColor = Color.FromArgb(255, 128, 192, 255);
    public Color glacierFillColor = Color.White;

    public bool DrawSpots = true;
    public bool DrawSpotBy = true;
    public bool spotDrawConnectingLines = true;
    public Color spotColor = Color.FromArgb(200, 255, 0, 255);
    public Color spotByColor = Color.FromArgb(200, 200, 200, 200);
    public Color spotConnectingLineColor = Color.FromArgb(200, 200, 200, 200);
    public int spotConnectingLineWeight = 3;
    public Color DestinationLineColor = Color.Red;
    public int DestinationLineWeight = 3;
    public int MaxSpots = 25;
    /// <summary>
    /// These instance values, not Constants.mapPixelWidth, are what the MaxDx scale uses.
    /// </summary>
    public int mapPixelWidth = 1280;
    public int mapPixelHeight = 1280;

    private MainForm frm;

    public MapConfig(MainForm pfrm)
    {
      frm = pfrm;
      // The file name must be set before ReadKeysFromConfig so that the keys are read from
      // WorldMap.config.
      SetConfigurationFileName("WorldMap.config");
      ReadKeysFromConfig();

    }
    public MapConfig()
    {
    }


    /// <summary>
    /// The field initializer sets _MaxDx without touching the form, so milesPerMapPixel changes
    /// only through this setter.
    /// </summary>
    public float MaxDx 
    {
      get => _MaxDx;
      set 
      {
        _MaxDx = value; 
        // The scale spreads twice the distance across the map width; the default 12437.57 miles
        // gives 24875.13 / 1280, about 19.43 miles per pixel. frm is dereferenced here, so this
        // needs an instance built with the MainForm constructor.
        frm.milesPerMapPixel =  (float)( _MaxDx * 2d     /     mapPixelWidth);
      }
    }
  }
}
