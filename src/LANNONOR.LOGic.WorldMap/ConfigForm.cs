/*
 * Runs the map setup dialog. It edits the owning MainForm's live MapConfig in place, so most
 * changes show on the map at once, and it keeps a copy that Cancel puts back. Load fills the
 * controls from that config and then clears the change flags that were raised while the values
 * were being filled in. Event handlers write each setting into the config and then either repaint
 * the owner's picture, update the spots, or raise needToRedrawMap and enable the Draw buttons for
 * a full map reload. OK writes the settings that were not written live. The Spots tab builds and
 * removes test spots in the owner's spot queue.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Win32;
using LANNONOR.Config;
using LANNONORWindowsControls;

namespace LANNONOR.LOGic.WorldMap
{
    public partial class ConfigForm : Form
    {
        /// <summary>
        /// Set by handlers whose change needs a full map reload. Cleared by btnDraw_Click, and set
        /// by Cancel only when the map was already redrawn.
        /// </summary>
        public bool needToRedrawMap;
        /// <summary>
        /// Set once btnDraw_Click has reloaded the map with settings that have not been confirmed.
        /// Cancel uses it to ask for another redraw from the restored config.
        /// </summary>
        public bool mapRedrawn;
        /// <summary>
        /// Raised by maxSpots_ValueChanged. Load clears it because filling maxSpots from the config
        /// can fire that handler.
        /// </summary>
        public bool MaxSpotsChanged = false;
        public bool LatLonChanged = false;
        private WindowConfig myWinConfig;
        /// <summary>
        /// The owner's myConfig object itself, not a copy, so every write here changes the running
        /// map's settings immediately.
        /// </summary>
        private MapConfig c;
        /// <summary>
        /// Copy of the config taken in Load. Cancel restores from it.
        /// </summary>
        private MapConfig cHold;

        /// <summary>
        /// Stays set while the mouse is over any child control, so a disabled control's tooltip is
        /// shown only once per entry from empty page area.
        /// </summary>
        private Control _currentToolTipControl; // The control the tooltip is currently being shown for.

        public ConfigForm()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // The dialog uses the system message-box font. Child controls that keep the default
            // font take it from the form.
            Font = SystemFonts.MessageBoxFont;
            // SystemEvents raises a static event, so this subscription keeps the form reachable
            // until ConfigForm_FormClosing removes it.
            Microsoft.Win32.SystemEvents.UserPreferenceChanged +=
                 new UserPreferenceChangedEventHandler(SystemEvents_UserPreferenceChanged);

        }

        /// <summary>
        /// Needs Owner to be a MainForm. A null or different owner makes the casts below throw.
        /// </summary>
        private void ConfigForm_Load(object sender, EventArgs e)
        {
            myWinConfig = new WindowConfig("WorldMap.config", this);
            // From here on c and the owner's myConfig are the same object until Cancel replaces
            // the owner's reference.
            c = ((MainForm)Owner).myConfig;
            cHold = (MapConfig)c.Copy();
            // A new MapConfig gives the default values, which each color control uses as its
            // ResetColor.
            MapConfig defaultMapConfig = new MapConfig();

            spnMaxDx.Value = (decimal)c.MaxDx;
            // The km spinner is derived from the mile value rather than stored separately.
            updateKM(spnMaxDx.Value);
            spnLat.Value = (decimal)c.LatHere;
            spnLon.Value = (decimal)c.LonHere;
            chkTopMost.Checked = Owner.TopMost;
            chkDXinKm.Checked = c.DXInKM;
            chkDrawSun.Checked = c.DrawSun;
            chkShowCurrentBandOnly.Checked = c.ShowCurrentBandOnly;
            chkDrawRivers.Checked = c.DrawRivers;
            chkDrawLatLonLines.Checked = c.DrawLatLonLines;
            waterfillcolor.Color = c.waterFillColor;
            waterfillcolor.ResetColor = defaultMapConfig.waterFillColor;
            landFillColor.Color = c.landFillColor;
            landFillColor.ResetColor = defaultMapConfig.landFillColor;
            glacierFillColor.Color = c.glacierFillColor;
            glacierFillColor.ResetColor = defaultMapConfig.glacierFillColor;
            countryBorderColor.Color = c.countryBorderColor;
            countryBorderColor.ResetColor = defaultMapConfig.countryBorderColor;
            stateBorderColor.Color = c.stateBorderColor;
            stateBorderColor.ResetColor = defaultMapConfig.stateBorderColor;
            grayLineFillColor.Color = c.grayLineFillColor;
            grayLineFillColor.ResetColor = defaultMapConfig.grayLineFillColor;


            // Setting Checked here raises the CheckedChanged handlers, which write back to c and
            // refresh the owner's spots.
            DrawSpots.Checked = c.DrawSpots;
            DrawSpotBy.Checked = c.DrawSpotBy;
            spotDrawConnectingLines.Checked = c.spotDrawConnectingLines;

            // Setting Checked from code does not raise Click, so the enable rules for the
            // dependent spot check boxes are applied by hand.
            DrawSpots_Click(null, null);

            // If this differs from the spinner's current value, maxSpots_ValueChanged fires during
            // Load. That is why MaxSpotsChanged is reset below.
            maxSpots.Value = c.MaxSpots;
            spotColor.Color = c.spotColor;
            spotByColor.Color = c.spotByColor;
            spotColor.ResetColor = defaultMapConfig.spotColor;
            spotByColor.ResetColor = defaultMapConfig.spotByColor;
            spotConnectingColor.Color = c.spotConnectingLineColor;
            spotConnectingColor.ResetColor = defaultMapConfig.spotConnectingLineColor;
            spotConnectingLineWeight.Value = c.spotConnectingLineWeight;

            LatLonWeight.Value = c.LatLonWeight;
            latLonColor.Color = c.LatLonColor;
            latLonColor.ResetColor = defaultMapConfig.LatLonColor;

            equatorPrimeColor.Color = c.EquatorPrimeColor;
            equatorPrimeColor.ResetColor = defaultMapConfig.EquatorPrimeColor;
            equatorPrimeWeight.Value = c.EquatorPrimeWeight;

            destinationLineColor.Color = c.DestinationLineColor;
            destinationLineColor.ResetColor = defaultMapConfig.DestinationLineColor;
            destinationLineWeight.Value = c.DestinationLineWeight;

            // Reads the owner's destination, moves it to a fixed off-map position, and stores it
            // back so no destination marker is drawn while the dialog is open.
            LatLon ll = ((MainForm)Owner)._destination;
            ll.Lat = 160;  //  Don't see a destination point on the map
            ll.Lon = -20;
            ((MainForm)Owner).picture1.Invalidate();
            ((MainForm)Owner)._destination = ll;


            // Control values set above may have fired handlers that enabled Draw or set flags.
            // Resetting them last makes the dialog open with nothing pending.
            btnDraw.Enabled = false; //  don't do it yet
            needToRedrawMap = false;
            MaxSpotsChanged = false;
            LatLonChanged = false;

            toolTip1.SetToolTip(btnDraw, toolTip1.GetToolTip(btnDraw2));  // so the mouseover control has the same tooltip

            // With no current band the text would be "()", but the label is hidden in that case.
            lblCurrentBand.Visible = ((MainForm)Owner).CurrentBand != null;
            lblCurrentBand.Text = "(" + ((MainForm)Owner).CurrentBand + ")";
        }

        /// <summary>
        /// Runs before the dialog closes with DialogResult.OK. It copies the settings that no
        /// handler writes live, such as lat/lon and TopMost, and rewrites a few that handlers
        /// already set.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            c.DrawRivers = chkDrawRivers.Checked;
            c.DrawSun = chkDrawSun.Checked;
            c.ShowCurrentBandOnly = chkShowCurrentBandOnly.Checked;
            c.DrawLatLonLines = chkDrawLatLonLines.Checked;
            c.LatLonColor = latLonColor.Color;
            c.LatLonWeight = (int)LatLonWeight.Value;
            c.EquatorPrimeColor = equatorPrimeColor.Color;
            c.EquatorPrimeWeight = (int)equatorPrimeWeight.Value;
            c.DXInKM = chkDXinKm.Checked;
            Owner.TopMost = chkTopMost.Checked;
            c.MaxSpots = (int)maxSpots.Value;
            c.LatHere = (double)spnLat.Value;
            c.LonHere = (double)spnLon.Value;

            toolTip1.SetToolTip(btnDraw, toolTip1.GetToolTip(btnDraw2));  // so the mouseover control has the same tooltip
        }

        #region MinMax handling
        /// <summary>
        /// Marks the map for a redraw.
        /// </summary>
        private void spnMaxDx_Click(object sender, EventArgs e)
        {
            needToRedrawMap = true;
        }

        private void spnMaxDxKM_Click(object sender, EventArgs e)
        {
            needToRedrawMap = true;
        }

        /// <summary>
        /// Acts only when the spinner's Changed flag is set. It then syncs the km box, stores the
        /// miles, and routes through mapfeature_Click so Draw becomes enabled.
        /// </summary>
        private void spnMaxDx_Leave(object sender, EventArgs e)
        {
            if (spnMaxDx.Changed)
            {
                updateKM(spnMaxDx.Value);
                c.MaxDx = (float)spnMaxDx.Value;
                mapfeature_Click(null, null);
            }
        }

        /// <summary>
        /// Converts km to miles by dividing by KM_PER_MI and clamps the result to the mile
        /// spinner's range. For example, a km entry whose quotient is below 100 becomes 100, and
        /// updateKM then rebuilds the km box from that clamped mile value.
        /// </summary>
        private void spnMaxDxKM_Leave(object sender, EventArgs e)
        {
            if (spnMaxDxKM.Changed)
            {
                decimal val = spnMaxDxKM.Value / (decimal)LANNONOR.Constants.KM_PER_MI;
                if (val < spnMaxDx.Minimum)
                    val = spnMaxDx.Minimum;
                else if (val > spnMaxDx.Maximum)
                    val = spnMaxDx.Maximum;

                spnMaxDx.Value = val;
                updateKM(spnMaxDx.Value);
                c.MaxDx = (float)val;
                mapfeature_Click(null, null);
            }
        }

        /// <summary>
        /// Multiplies miles by KM_PER_MI and clamps the result to the km spinner's 160 to 20018
        /// range from the designer, so both boxes stay inside their limits.
        /// </summary>
        private void updateKM(decimal mi)
        {
            decimal km = mi * (decimal)LANNONOR.Constants.KM_PER_MI;
            if (km < spnMaxDxKM.Minimum)
                km = spnMaxDxKM.Minimum;
            else if (km > spnMaxDxKM.Maximum)
                km = spnMaxDxKM.Maximum;

            spnMaxDxKM.Value = km;
        }
        #endregion MinMax handling


        /// <summary>
        /// Puts a fixed literal in the mile spinner and derives the km box from it, while c.MaxDx
        /// takes Constants.MAX_RADIUS directly.
        /// </summary>
        private void cmdWholeEarth_Click(object sender, EventArgs e)
        {
            spnMaxDx.Value = 12437.565315562m;
            updateKM(spnMaxDx.Value);
            c.MaxDx = (float)Constants.MAX_RADIUS;
            mapfeature_Click(null, null);
        }

        /// <summary>
        /// Redraws the sun and gray line from the current config.
        /// </summary>
        private void grayLineFillColor_ValueChanged(object sender, EventArgs e)
        {
            ((MainForm)Owner).DrawSun(true);
        }

        /// <summary>
        /// Sun drawing starts or stops at once, with no map reload.
        /// </summary>
        private void chkDrawSun_Click(object sender, EventArgs e)
        {
            c.DrawSun = chkDrawSun.Checked;

            if (chkDrawSun.Checked)
                ((MainForm)Owner).DrawSun(true);
            else
                ((MainForm)Owner).StopSun();
        }

        /// <summary>
        /// Also called after sample spots are added or removed, so the count stays current without
        /// re-entering the tab.
        /// </summary>
        private void tabPage2_Enter(object sender, EventArgs e)
        {
            lblSpotCount.Text = string.Format("{0:d} spots currently in buffer", ((MainForm)Owner).spotQueue.Count);
        }

        /// <summary>
        /// Connecting lines need both spots and spot-by drawing, so unchecking spots cascades down.
        /// Those cascaded unchecks fire their CheckedChanged handlers, which update c.
        /// </summary>
        private void DrawSpots_Click(object sender, EventArgs e)
        {
            if (DrawSpots.Checked == false)
            {
                DrawSpotBy.Checked = false;
                spotDrawConnectingLines.Checked = false;
            }
            DrawSpotBy.Enabled = DrawSpots.Checked;
            spotDrawConnectingLines.Enabled = DrawSpots.Checked && DrawSpotBy.Checked;
        }

        /// <summary>
        /// Same rule one level down: connecting lines stay enabled only while both parent boxes are
        /// checked.
        /// </summary>
        private void DrawSpotBy_Click(object sender, EventArgs e)
        {
            if (DrawSpotBy.Checked == false)
            {
                spotDrawConnectingLines.Checked = false;
            }
            spotDrawConnectingLines.Enabled = DrawSpots.Checked && DrawSpotBy.Checked;
        }

        /// <summary>
        /// Wired to the ValueChanged event of the water, land, country-border and state-border
        /// color controls.
        /// </summary>
        private void ValueChanged_NeedToRedraw(object sender, EventArgs e)
        {
            needToRedrawMap = true;
        }



        /// <summary>
        /// Stores the new limit, then asks the owner to re-evaluate which spots are visible and
        /// repaint.
        /// </summary>
        private void maxSpots_ValueChanged(object sender, EventArgs e)
        {
            c.MaxSpots = Convert.ToInt32(maxSpots.Value);

            MaxSpotsChanged = true;
            ((MainForm)Owner).ChangeSpotColorAndVisibility();
            ((MainForm)Owner).picture1.Invalidate();
        }

        /// <summary>
        /// Restores the lat/lon line weight from a fresh MapConfig's default.
        /// </summary>
        private void equatorPrimeColor_ResetClicked(object sender, EventArgs e)
        {
            LatLonWeight.Value = new MapConfig().LatLonWeight;
        }


        /// <summary>
        /// Restores the equator/prime weight to its default and marks the map for a redraw.
        /// </summary>
        private void equatorPrimeColor_ResetClicked_1(object sender, EventArgs e)
        {
            equatorPrimeWeight.Value = new MapConfig().EquatorPrimeWeight;
            needToRedrawMap = true;
        }

        /// <summary>
        /// Wired to the connecting-line color's reset. It puts the weight spinner back to its
        /// default too.
        /// </summary>
        private void spotConnectingColor_ResetClicked(object sender, EventArgs e)
        {
            spotConnectingLineWeight.Value = new MapConfig().spotConnectingLineWeight;
        }

        /// <summary>
        /// Restores the lat/lon line weight from a fresh MapConfig and marks the map for a redraw.
        /// </summary>
        private void latLonColor_ResetClicked(object sender, EventArgs e)
        {
            LatLonWeight.Value = new MapConfig().LatLonWeight;
            needToRedrawMap = true;
        }


        #region Font changed

        private void SystemEvents_UserPreferenceChanged(object sender,
                                                UserPreferenceChangedEventArgs e)
        {
            // Only the Window category triggers a refresh. Other preference changes are ignored.
            if (e.Category == UserPreferenceCategory.Window) // Font may have changed
                Font = SystemFonts.MessageBoxFont;
        }

        private void ConfigForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            //  Deregister so we don't try to update a form that isn't there
            Microsoft.Win32.SystemEvents.UserPreferenceChanged -=
                new UserPreferenceChangedEventHandler(SystemEvents_UserPreferenceChanged);
            // Stores the window state through the WindowConfig created in Load.
            myWinConfig.Save();
        }
        #endregion Font changed

        /// <summary>
        /// Replaces the owner's config with a fresh copy of cHold, so cHold itself stays untouched.
        /// The designer's DialogResult.Cancel then closes the form.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            ((MainForm)Owner).myConfig = (MapConfig)cHold.Copy();
            // If Draw already reloaded the map with edited settings, the map must be redrawn again
            // to show the restored ones.
            if (mapRedrawn == true)
            {
                needToRedrawMap = true;
            }
            else
            {
                needToRedrawMap = false;
            }
        }

        #region button handling
        private void btnDrawSampleSpots_Click(object sender, EventArgs e)
        {
            // Clears earlier samples first, so repeated clicks do not pile up test spots.
            btnRemoveSample_Click(null, null);
            WhereItIs w = new WhereItIs(c.LatHere, c.LonHere);
            spotRec sr = new spotRec();

            // Passes bearing 315 and a distance of 0.8 × MaxDx × KM_PER_MI. With MaxDx at 1000 the
            // distance is 800 × KM_PER_MI.
            LANNONOR.LOGic.LatLon ll = w.LatLonAtDestination(315, c.MaxDx * LANNONOR.Constants.KM_PER_MI * .8);
            sr.Lat = ll.Lat;
            sr.Lon = ll.Lon;
            sr.Freq = 7.055;
            sr.FreqTX = 7.050;
            sr.ActualMode = "CW";
            sr.Band = "40M";
            sr.Call = "K0TST/QQ1";
            sr.time = DateTime.UtcNow;
            sr.Comment = "LOGic Map test spot";
            sr.Location = "Podunk";
            sr.SpotByLat = c.LatHere;
            sr.SpotByLon = c.LonHere;
            sr.SpotByCall = "W9TST/QQ1";
            sr.SpotByLocation = "Narnia";
            // testSpot is set only here and not reassigned before the later addSpot calls on the
            // same sr.
            sr.testSpot = true;
            ((MainForm)Owner).addSpot(sr);

            // The second and third samples overwrite the fields of the same sr object before each
            // addSpot call.
            sr.Lat = 51.5000;
            sr.Lon = -0.1000;
            sr.Freq = 14.275;
            sr.Band = "20M";
            sr.FreqTX = 14.270;
            sr.ActualMode = "USB";
            sr.Call = "G3ABC";
            sr.time = DateTime.UtcNow;
            sr.Comment = "LOGic map test spot";
            sr.Location = "UK";
            sr.SpotByLat = 39;
            sr.SpotByLon = -77;
            sr.SpotByCall = "W9TST";
            sr.SpotByLocation = "Southern United States";

            ((MainForm)Owner).addSpot(sr);

            sr.Lat = -6;
            sr.Lon = 22.5000;
            sr.Freq = 14.010;
            sr.FreqTX = 0;
            sr.Band = "20M";
            sr.ActualMode = "CW";
            sr.Call = "F6ABC";
            sr.time = DateTime.UtcNow;
            sr.Comment = "LOGic map test spot";
            sr.Location = "Dem. Rep. of Congo";
            sr.SpotByLat = 51;
            sr.SpotByLon = 11;
            sr.SpotByCall = "F6ABC";
            sr.SpotByLocation = "Germany";
            ((MainForm)Owner).addSpot(sr);

            ((MainForm)Owner).ChangeSpotColorAndVisibility();
            tabPage2_Enter(null, null);
        }

        /// <summary>
        /// Removes every spot flagged testSpot, one per pass. Removing an entry while the foreach
        /// is enumerating spotQueue would break the enumeration, so each pass finds a single key,
        /// leaves the loop, removes it, and scans again until none is found.
        /// </summary>
        private void btnRemoveSample_Click(object sender, EventArgs e)
        {
            while (true)
            {
                int? testSpotKey = null;

                foreach (KeyValuePair<int, spotRec> kpair in ((MainForm)Owner).spotQueue)
                {
                    if (kpair.Value.testSpot == true)
                    {
                        testSpotKey = kpair.Key;
                        break;
                    }
                }
                if (testSpotKey == null)
                    break;
                spotRec s = ((MainForm)Owner).spotQueue[(int)testSpotKey];
                ((MainForm)Owner).picture1.Controls.Remove(s.spotRef);
                if (s.spotByRef != null)
                    ((MainForm)Owner).picture1.Controls.Remove(s.spotByRef);
                ((MainForm)Owner).spotQueue.Remove((int)testSpotKey);
                ((MainForm)Owner).picture1.Invalidate();
            }

            tabPage2_Enter(null, null);
        }
        /// <summary>
        /// Writes through the owner's myConfig reference, which is the same object as c until
        /// Cancel.
        /// </summary>
        private void spotDrawConnectingLines_CheckStateChanged(object sender, EventArgs e)
        {
            ((MainForm)Owner).myConfig.spotDrawConnectingLines = spotDrawConnectingLines.Checked;
            ((MainForm)Owner).picture1.Invalidate();
        }

        private void DrawSpots_CheckedChanged(object sender, EventArgs e)
        {
            c.DrawSpots = DrawSpots.Checked;
            ((MainForm)Owner).ChangeSpotColorAndVisibility();
        }

        private void DrawSpotBy_CheckedChanged(object sender, EventArgs e)
        {
            c.DrawSpotBy = DrawSpotBy.Checked;
            ((MainForm)Owner).ChangeSpotColorAndVisibility();
        }

        /// <summary>
        /// Shared by the Click events of spotColor and spotByColor, so it reads both colors
        /// whichever one was used.
        /// </summary>
        private void spotColor_ValueChanged(object sender, EventArgs e)
        {
            c.spotColor = spotColor.Color;
            c.spotByColor = spotByColor.Color;
            ((MainForm)Owner).ChangeSpotColorAndVisibility();
            ((MainForm)Owner).picture1.Invalidate();
        }

        /// <summary>
        /// Stores the weight and reuses the spot color handler to refresh and repaint.
        /// </summary>
        private void spotConnectingLineWeight_ValueChanged(object sender, EventArgs e)
        {
            c.spotConnectingLineWeight = (int)spotConnectingLineWeight.Value;
            spotColor_ValueChanged(null, null);
        }

        /// <summary>
        /// Disables both Draw buttons until the next map-feature change. It then runs the owner's
        /// resize path, copies the center point into the owner's w, reloads the map and re-plots
        /// the spots, in that order.
        /// </summary>
        private void btnDraw_Click(object sender, EventArgs e)
        {
            btnDraw.Enabled = false;
            btnDraw2.Enabled = false;
            ((MainForm)Owner).isResize = true;
            ((MainForm)Owner).Form1_ResizeEnd(null, null);
            ((MainForm)Owner).w.LatHere = c.LatHere;
            ((MainForm)Owner).w.LonHere = c.LonHere;
            ((MainForm)Owner).LoadMap(true);
            ((MainForm)Owner).PlotSpots();

            needToRedrawMap = false;
            mapRedrawn = true;
        }


        /// <summary>
        /// Copies every map-feature control into c in one go, so a call from any control or from
        /// code keeps all of them in sync. Enabling btnDraw also enables btnDraw2 through
        /// btnDraw_EnabledChanged.
        /// </summary>
        private void mapfeature_Click(object sender, EventArgs e)
        {
            c.waterFillColor = waterfillcolor.Color;
            c.landFillColor = landFillColor.Color;
            c.stateBorderColor = stateBorderColor.Color;
            c.countryBorderColor = countryBorderColor.Color;
            c.glacierFillColor = glacierFillColor.Color;
            c.DrawRivers = chkDrawRivers.Checked;
            c.LatLonColor = latLonColor.Color;
            c.LatLonWeight = (int)LatLonWeight.Value;
            c.EquatorPrimeColor = equatorPrimeColor.Color;
            c.EquatorPrimeWeight = (int)equatorPrimeWeight.Value;
            c.DrawLatLonLines = chkDrawLatLonLines.Checked;

            needToRedrawMap = true;

            btnDraw.Enabled = true;
        }

        /// <summary>
        /// Wired to both the destination color control and the weight spinner. A repaint is enough
        /// here, with no map reload.
        /// </summary>
        private void destinationLineColor_Click(object sender, EventArgs e)
        {
            c.DestinationLineColor = destinationLineColor.Color;
            c.DestinationLineWeight = (int)destinationLineWeight.Value;
            ((MainForm)Owner).picture1.Invalidate();
        }


        /// <summary>
        /// Handles both the connecting-line color and its weight spinner, and only repaints the
        /// owner's picture.
        /// </summary>
        private void spotConnectingColor_Click(object sender, EventArgs e)
        {
            c.spotConnectingLineColor = spotConnectingColor.Color;
            c.spotConnectingLineWeight = (int)spotConnectingLineWeight.Value;
            ((MainForm)Owner).picture1.Invalidate();
        }

        /// <summary>
        /// Wired to both Click and ResetClicked, so a reset also updates the stored color and
        /// redraws the sun layer.
        /// </summary>
        private void grayLineFillColor_Click(object sender, EventArgs e)
        {
            c.grayLineFillColor = grayLineFillColor.Color;
            ((MainForm)Owner).DrawSun(true);
        }
        #endregion

        /// <summary>
        /// Keeps the Draw buttons on both tabs enabled or disabled together.
        /// </summary>
        private void btnDraw_EnabledChanged(object sender, EventArgs e)
        {
            btnDraw2.Enabled = btnDraw.Enabled;
        }

        /// <summary>
        /// Converts miles to km directly and marks a redraw, but only when the spinner has focus.
        /// </summary>
        private void spnMaxDx_ValueChanged(object sender, EventArgs e)
        {
            if (ActiveControl == spnMaxDx)  // Human changed it ... not just some program code that moved map
            {
                spnMaxDxKM.Value = spnMaxDx.Value * (decimal)LANNONOR.Constants.KM_PER_MI;
                c.MaxDx = (float)spnMaxDx.Value;
                needToRedrawMap = true;
            }
        }

        private void spnLatLon_Leave(object sender, EventArgs e)
        {
            // Stores both coordinates when either changed. Draw is enabled only if the box being
            // left is itself changed.
            if (spnLat.Changed || spnLon.Changed)
            {
                c.LatHere = (double)spnLat.Value;
                c.LonHere = (double)spnLon.Value;
                // Assumes the sender is one of the two lat/lon spinners this handler is wired to.
                if (((LANNONORNumericUpDown)sender).Changed)
                {
                    mapfeature_Click(null, null);
                }
            }
        }

        private void ConfigForm_MouseMove(object sender, MouseEventArgs e)
        {
            // e.Location is in the tab page's coordinates, which GetChildAtPoint expects.
            Control ctl = ((Control)sender).GetChildAtPoint(e.Location);

            if (ctl != null)
            {
                // Disabled controls do not show their own tooltips, so the page shows the stored
                // text at the control's center.
                if (ctl.Enabled == false && _currentToolTipControl == null)
                {
                    string toolTipText = toolTip1.GetToolTip(ctl);
                    toolTip1.Show(toolTipText, ctl, ctl.Width / 2, ctl.Height / 2);
                    _currentToolTipControl = ctl;
                }
            }
            else
            {
                // The pointer has reached empty page area. Hide any tooltip shown manually and
                // allow the next one.
                if (_currentToolTipControl != null)
                {
                    toolTip1.Hide(_currentToolTipControl);
                }
                _currentToolTipControl = null;
            }
        }

        private void chkShowCurrentBandOnly_CheckedChanged(object sender, EventArgs e)
        {
            // Changes only spot visibility, so updating the spots and repainting is enough.
            c.ShowCurrentBandOnly = chkShowCurrentBandOnly.Checked;

            ((MainForm)Owner).ChangeSpotColorAndVisibility();
            ((MainForm)Owner).picture1.Invalidate();
        }

        private void lblCurrentBand_Click(object sender, EventArgs e)
        {

        }

        private void spnLat_ValueChanged(object sender, EventArgs e)
        {
            // Goes through mapfeature_Click, so a typed latitude enables Draw.
            if (ActiveControl == spnLat)  // Human changed it ... not Load filling the boxes
                mapfeature_Click(null, null);
        }
    }
}
