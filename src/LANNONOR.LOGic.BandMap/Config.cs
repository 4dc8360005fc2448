/*
 * Holds the band map's settings with their defaults, then overlays whatever BandMap.config stores
 * when an instance is constructed.
 */
using System.Drawing;
using LANNONOR.Config;

namespace LANNONOR.LOGic.BandMap
{
    public class Config : LANNONORConfig
    {

        public bool SetRotor = false;
        public bool SetRig = false;

        //Rig
        public Color RigBackColor = Color.FromArgb(0, 0, 200);
        public Color RigForeColor = Color.FromArgb(240, 240, 240);


        //Tuned Window
        public double InnerTunedWindow = 2;
        public Color InnerTunedWindowBackColor = Color.FromArgb(200, 200, 200);
        public Color InnerTunedWindowForeColor = Color.FromArgb(0, 0, 0);
        public double OuterTunedWindow = 10;
        public Color OuterTunedWindowBackColor = Color.FromArgb(230, 230, 230);
        public Color OuterTunedWindowForeColor = Color.FromArgb(0, 0, 0);

        //Spot Retention
        public int SpotRetentionSeconds = 600;

        public Config()
        {
            // The file name is set before reading so that the keys come from BandMap.config.
            SetConfigurationFileName("BandMap.config");
            ReadKeysFromConfig();
        }
    };
}
