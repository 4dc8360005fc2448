/*
 * Draws a world map into a bitmap in either an azimuthal projection centred on the home position
 * or a cylindrical one. It overlays the sun and the night-side shading, turns mouse positions into
 * distance and bearing, and places spot markers as child controls over the picture box. Form1_Load
 * creates the configuration and copies the home position into w, then sets milesPerMapPixel. After
 * that LoadMap runs: it builds or reads the cached map image and copies it into backgroundBuffer.
 * DrawSun then rebuilds displayBuffer from that buffer on every sun timer tick. Resizing sets
 * isResize, and ResizeEnd recomputes milesPerScreenPixel and moves the spots. Every projection
 * helper shares the WhereItIs instance w: each call to SetCoords replaces the point whose Bearing
 * and DXMiles are read next.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using LANNONOR;
using LANNONOR.Config;

namespace LANNONOR.LOGic.WorldMap
{

    public partial class MainForm : Form
    {

        #region Properties

        /// <summary>
        /// Whitespace-only or empty values are stored as null. ChangeSpotColorAndVisibility treats
        /// a null band as "no filter", so setting the band immediately re-filters every spot
        /// marker.
        /// </summary>
        public string CurrentBand
        {
            get { return _band; }
            set
            {
                _band = value;
                if (string.IsNullOrWhiteSpace(_band))
                    _band = null;
                ChangeSpotColorAndVisibility();
            }
        }
        public bool? ShowCurrentBandOnly { get; set; }

        #endregion

        #region Local Variables

        /// <summary>
        /// Map units to leave between the edge of the bitmap and the water disk. The disk is drawn
        /// with radius MAX_RADIUS minus this margin, and the gray border ring and the cutout
        /// ellipses are sized from it as well.
        /// </summary>
        readonly private int mapMargin = 100; // Leave space around the Earth image
        public MapConfig myConfig;
        private WindowConfig myWinConfig;
        /// <summary>
        /// Shared distance and bearing calculator. SetCoords is called just before each read of
        /// Bearing or DXMiles, so only the most recent SetCoords call determines those values.
        /// </summary>
        internal WhereItIs w = new WhereItIs();
        private string _band;
        /// <summary>
        /// A latitude of -999 means no destination is set. picture1_Paint draws the destination
        /// line only when Lat is at least -90.
        /// </summary>
        internal LatLon _destination = new LatLon(-999, -999);
        MapCallback _Callback = new MapCallback();
        internal bool ServerMode = false;
        #endregion

        #region Publics
        /// <summary>
        /// Map units per bitmap pixel. It is the reciprocal of the scale in DrawMap's transform, so
        /// a pen width of N * milesPerMapPixel draws N pixels wide. For example, with MaxDx 12000
        /// and mapPixelWidth 2400 it is 24000/2400 = 10, and a weight of 2 becomes a 20-unit pen,
        /// which is 2 pixels.
        /// </summary>
        public float milesPerMapPixel;
        /// <summary>
        /// Miles per screen pixel of the picture box. Form1_ResizeEnd sets it as MaxDx divided by
        /// half the picture width, and both mouse readout and spot placement divide or multiply by
        /// it.
        /// </summary>
        public double milesPerScreenPixel;
        /// <summary>
        /// backgroundBuffer holds the map without the sun; displayBuffer is rebuilt from it on
        /// every DrawSun call. StopSun shows backgroundBuffer directly.
        /// </summary>
        internal Bitmap backgroundBuffer,
            displayBuffer;
        private FormWindowState oldWindowState;
        /// <summary>
        /// While true, picture1_Paint draws nothing, so spot lines aren't painted at stale
        /// positions. Form1_ResizeEnd clears the flag after repositioning the spots.
        /// </summary>
        internal bool isResize = false;
        public LatLon Destination
        {
            get { return _destination; }
            set { _destination = value; }
        }
        public MapCallback Callback
        {
            get { return _Callback; }
        }
        #endregion

        #region Form Initialization

        /// <summary>
        /// The font is replaced after InitializeComponent so the layout scales from the message box
        /// font. The UserPreferenceChanged subscription is on a static event, so
        /// MainForm_FormClosing removes it again.
        /// </summary>
        public MainForm()
        {
            InitializeComponent();
            Font = SystemFonts.MessageBoxFont;
            SystemEvents.UserPreferenceChanged +=
                new UserPreferenceChangedEventHandler(SystemEvents_UserPreferenceChanged);
        }


        /// <summary>
        /// On-disk record layout with no padding. Only the three Int16 fields make up the 6 bytes
        /// read per record; lat and lon are not taken from the file but filled in by SetLatLon
        /// after each read.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        private struct coord_rec // Type used to read coordinate file
        {
            public Int16 code;
            public Int16 latmins;
            public Int16 lonmins;
            public float lat;
            public float lon;

            /// <summary>
            /// Converts whole minutes to degrees, for example latmins 2730 gives 45.5 and lonmins
            /// -4500 gives -75.
            /// </summary>
            public void SetLatLon()
            {
                lat = latmins / 60F;
                lon = lonmins / 60F;
            }
        }

        /// <summary>
        /// The order matters here. myConfig must exist before w, milesPerMapPixel and LoadMap use
        /// it, and milesPerMapPixel must be set before LoadMap, because DrawMap sizes its pens from
        /// it.
        /// </summary>
        private void Form1_Load(object sender, EventArgs e)
        {
            // create configuration settings object
            myConfig = new MapConfig(this);

            w.LatHere = myConfig.LatHere; // LANNONOR config values
            w.LonHere = myConfig.LonHere;
            myWinConfig = new WindowConfig("WorldMap.config", this);

            // A non-square picture box is squared by running the resize logic once, which also
            // sets isResize so the final Form1_ResizeEnd call recomputes the screen scale.
            if (picture1.Width != picture1.Height)
                Form1_Resize(null, null); // fix vertical window shape

            // In azimuthal mode the bitmap spans 2 * MaxDx miles across its width. The cylindrical
            // map spans 800 units, matching the 800-wide transform in DrawMap.
            if (myConfig.Projection == "A")
                this.milesPerMapPixel = (float)(myConfig.MaxDx * 2.0 / myConfig.mapPixelWidth);
            else
                this.milesPerMapPixel = 800F / myConfig.mapPixelWidth;

            LoadMap();

            toolTip1.SetToolTip(txtDX,"Distance (" + (myConfig.DXInKM ? "km)" : "mi)"));

            // The queue keeps a reference back to this form.
            spotQueue.mainForm = this;
            chkSetRig.Checked = myConfig.SetRig;
            chkSetRotor.Checked = myConfig.SetRotor;
            // Form1_ResizeEnd only computes milesPerScreenPixel and places spots when isResize was
            // set by an earlier resize.
            Form1_ResizeEnd(null, null);
        }

        #endregion

        #region Map Drawing

        public void LoadMap()
        {
            LoadMap(false);
        }

        /// <summary>
        /// The map is drawn only when the cache file is missing or a redraw is forced; after that
        /// it is always loaded back from the file. Disposing Cache releases the file so a later
        /// forced DrawMap can overwrite it. Cloning into backgroundBuffer keeps a clean copy that
        /// DrawSun can start from.
        /// </summary>
        internal void LoadMap(bool ForceRedraw)
        {
            displayBuffer = new Bitmap(myConfig.mapPixelWidth, myConfig.mapPixelHeight, PixelFormat.Format32bppArgb);
            if (!File.Exists(CACHEFILENAME) || (ForceRedraw == true))
                DrawMap();
                Bitmap Cache = new Bitmap(CACHEFILENAME);
                Graphics gd = Graphics.FromImage(displayBuffer);
                gd.DrawImageUnscaled(Cache, 0, 0);

                gd.Dispose();
                Cache.Dispose();
            picture1.Image = displayBuffer;
            backgroundBuffer = (Bitmap)displayBuffer.Clone();
            DrawSun(false);
        }

        /// <summary>
        /// A "Drawing..." notice is painted straight onto the picture box surface while the map is
        /// built off-screen. Layers are drawn in order, so later fills cover earlier ones: water
        /// disk, land, islands, glaciers, lakes, inner borders, rivers, grid, equator, poles, the
        /// home cross and the outer ring. The result is saved as the PNG cache.
        /// </summary>
        private void DrawMap()
        {
            Cursor.Current = Cursors.WaitCursor;
            Graphics gg = picture1.CreateGraphics();
            System.Drawing.Font f = new System.Drawing.Font(FontFamily.GenericSansSerif, 36, FontStyle.Regular);
            gg.DrawString("Drawing...", f, Brushes.Red, 30, picture1.Height * 0.3f);
            gg.Dispose();
            f.Dispose();

            Bitmap mapBuffer = new Bitmap(myConfig.mapPixelWidth, myConfig.mapPixelHeight, PixelFormat.Format32bppArgb);
            Graphics g = Graphics.FromImage(mapBuffer);
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.FillRectangle(Brushes.Black, 0, 0, myConfig.mapPixelWidth, myConfig.mapPixelHeight);        

            // Scale and translate put the home position (map origin) at the bitmap centre with
            // north up. The translate applies first: map (0,0) moves to (MaxDx, -MaxDx), and the
            // negative Y scale then gives (width/2, width/2).
            if (myConfig.Projection == "A")
            {
                float scale = myConfig.mapPixelWidth / (myConfig.MaxDx*2);
                g.ScaleTransform(scale, -scale);
                g.TranslateTransform(myConfig.MaxDx, -myConfig.MaxDx);
            }
            else
            {
                // With mapPixelWidth 800 the scale is 1, so longitude 0 and latitude 0 land at
                // pixel (400,400) and longitude 180 at x 580. Y is not negated in this branch.
                float scale = myConfig.mapPixelWidth / 800F;
                g.ScaleTransform(scale, scale);
                g.TranslateTransform(400, 400);
            }

            // water-filled circle of radius 1/2 Earth
            GraphicsPath gp = new GraphicsPath();
            // A negative height is used because Y is flipped. The rectangle starts at (-R+margin,
            // R-margin) and extends downward in map space, giving a disk of radius R minus margin
            // around the origin.
            gp.AddEllipse(-(float)Constants.MAX_RADIUS + mapMargin,(float)Constants.MAX_RADIUS - mapMargin, (float)Constants.MAX_RADIUS * 2 - mapMargin * 2, -(float)Constants.MAX_RADIUS * 2 + mapMargin * 2);
            using (Brush b = new SolidBrush(myConfig.waterFillColor))
                g.FillPath(b, gp);
            // File names beginning with "p" are drawn as closed polygons; the two-argument
            // overload below draws outlines only, with no fill.
            drawMapData("pborder.pnt",   ref g, myConfig.countryBorderColor, myConfig.landFillColor);
            drawMapData("pisland.pnt",   ref g, myConfig.countryBorderColor, myConfig.landFillColor);
            drawMapData("pglacier.pnt",  ref g, myConfig.countryBorderColor, myConfig.glacierFillColor);
            drawMapData("plake.pnt",     ref g, myConfig.countryBorderColor, myConfig.waterFillColor);

            // Draw country & state borders
            drawMapData("pusa48.pnt",    ref g, myConfig.stateBorderColor);
            drawMapData("pmexico.pnt",   ref g, myConfig.stateBorderColor);
            drawMapData("pcanprov.pnt",  ref g, myConfig.stateBorderColor);
            drawMapData("paust.pnt",     ref g, myConfig.stateBorderColor);

            if (myConfig.DrawRivers)
                drawMapData("river.pnt", ref g, myConfig.waterFillColor);

            // Draw Latitude and Longitude lines

            if (myConfig.DrawLatLonLines)
            {
                // The pen width is LatLonWeight pixels, because milesPerMapPixel cancels the
                // transform's scale.
                using (Pen p = new Pen(myConfig.LatLonColor, myConfig.LatLonWeight * milesPerMapPixel))  // width 1 pixel
                {
                    // Latitude circles every 15 degrees from -75 to 75. The 0 value is drawn here
                    // too and then drawn again with the equator pen further down.
                    for (float i = -75.0F; i <= 75; i += 15)
                        g.DrawPath(p, PlotClosedCurve(LatLonGrid.LatLine(i)));
                    // Meridians every 15 degrees, skipping 0 and 180, which are drawn afterwards
                    // with the equator and prime meridian pen.
                    for (float i = -165.0F; i < 0; i += 15)
                        g.DrawPath(p, PlotCurve(LatLonGrid.LonLine(i)));
                    for (float i = 15.0F; i < 180; i += 15)
                        g.DrawPath(p, PlotCurve(LatLonGrid.LonLine(i)));
                }
            }
            Pen pen1 = new Pen(myConfig.EquatorPrimeColor, myConfig.EquatorPrimeWeight * milesPerMapPixel),
                pen2 = new Pen(myConfig.LatLonColor, myConfig.LatLonWeight * milesPerMapPixel);
            if (myConfig.DrawLatLonLines)
            {
                // Draw 180/-180 meridian
                g.DrawPath(pen1, PlotCurve(LatLonGrid.LonLine(180)));
                // Draw 0 meridian
                g.DrawPath(pen1, PlotCurve(LatLonGrid.LonLine(0)));
            }
            if (myConfig.DrawLatLonLines || myConfig.DrawEquator)
            {
                // Draw Equator
                g.DrawPath(pen1, PlotClosedCurve(LatLonGrid.LatLine(0)));
            }
            pen1.Dispose();
            pen2.Dispose();

            // Ten pixels expressed in map units, used for the pole dots and the home cross.
            float markerRadius = 10 * milesPerMapPixel; // N and S poles and home

            // Draw north and south poles
            g.FillEllipse(Brushes.Red, PlotRectangle(new LatLon(90, 0), markerRadius, markerRadius));
            g.FillEllipse(Brushes.Red, PlotRectangle(new LatLon(-90, 0), markerRadius, markerRadius));
            // Draw our callsign
            using (Pen pen = new Pen(System.Drawing.Color.Yellow, markerRadius / 4))
            {
                DrawX(g, pen, new LatLon(myConfig.LatHere, myConfig.LonHere), markerRadius);
            }

            // Done drawing
            using (Pen borderPen = new Pen(System.Drawing.Color.FromArgb(255, 128, 128, 128), 150))
            {
                g.DrawPath(borderPen, gp);
            }
            gp.Dispose();
            g.Dispose();

            mapBuffer.Save(CACHEFILENAME, ImageFormat.Png);
            mapBuffer.Dispose();
            Cursor.Current = Cursors.Default;
        }

        public void drawMapData(string FileName, ref Graphics g, Color lineColor, Color fillColor)
        {
            xDrawMapData(FileName, ref g, lineColor, fillColor);
        }
        public void drawMapData(string FileName, ref Graphics g, Color lineColor)
        {
            xDrawMapData(FileName, ref g, lineColor, null);
        }

        /// <summary>
        /// Reads an embedded point file record by record. A code above 1000 starts a new object and
        /// flushes the previous one to DrawObject. Codes from 0 to 1000 add points, negative codes
        /// are skipped, and a code of 0 or a short read ends the file. minDX tracks the smallest
        /// home distance among the current object's points, for DrawObject's wrap-around test.
        /// </summary>
        private void xDrawMapData(string FileName, ref Graphics g, Color lineColor, object fillColor)
        {
            coord_rec prec = new coord_rec();
            prec.code = -1;
            coord_rec lastrec = new coord_rec();
            bool LastRecIsHeader = false;
            float fx = 0, fy = 0, fxlast = 0, fylast = 0;

            Stream strm = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(
                   "LANNONOR.LOGic.WorldMap.MapData." + FileName);
            if (strm == null)
                throw new Exception("LANNONOR.LOGic.WorldMap.MapData."+FileName+" not found.");
            BinaryReader br = new BinaryReader(strm);
            int sizeofRecord = 6;
            Pen myPen = new Pen(lineColor, 0.001f); // width 1 pixel
            // Only the first letter decides the drawing mode. For example, "plake.pnt" becomes a
            // closed, optionally filled polygon, while "river.pnt" becomes an open curve.
            bool isPolygon = (FileName.Substring(0, 1) == "p"); // is vector data for 1 polygon
            Brush myBrush=null;
            if (fillColor != null)
                myBrush = new SolidBrush((Color)fillColor);

            List<PointF> myPoints = new List<PointF>();
            // One unmanaged buffer is reused for every record and freed after the loop.
            IntPtr coordRecPtr = Marshal.AllocHGlobal(sizeofRecord);
            double minDX = 0;

            // prec.code starts at -1 so the loop runs at least once.
            while (prec.code != 0)
            {
                lastrec = prec;

                try
                {
                    // At the end of the stream ReadBytes returns fewer than 6 bytes, and
                    // Marshal.Copy then throws. The catch turns that into a normal end of the loop
                    // for files without a 0 terminator.
                    Marshal.Copy(br.ReadBytes(sizeofRecord), 0, coordRecPtr, sizeofRecord);
                }
                catch
                {
                    break;
                }

                prec = (coord_rec)Marshal.PtrToStructure(coordRecPtr, prec.GetType());

                Int16 code = prec.code;
                prec.SetLatLon();

                switch (myConfig.Projection)
                {
                    case "A":   // Azimuthal Equidistant projection
                        // Earth origin is at latHere, lonHere - origin at 0,0 on bitmap, North at top of bitmap
                        // distance from 0,0 denotes distance in miles to edge of page (Earth radius * pi)
                        w.SetCoords(prec.lat, prec.lon);
                        // x = d·sin(bearing) and y = d·cos(bearing), so bearing 0 points up the
                        // flipped Y axis and bearing 90 points east. For example, 1000 mi at 90
                        // degrees gives (1000, 0). The int casts truncate to whole miles.
                        double brg = w.Bearing * (Math.PI / 180); // convert degrees to radians
                        fx = (int)(w.DXMiles * Math.Sin(brg));	// X origin is 0
                        fy = (int)(w.DXMiles * Math.Cos(brg));
                        break;
                    case "C":   // Cylindrical Projection from Arcinfo binary file
                        fx = (prec.lon);  // X origin is 180 W; 
                        fy = (prec.lat);  //  Y origin is 90 N 
                        break;
                }

                // The previous object is flushed using the coordinates of its own header, held in
                // fxlast and fylast, before those are updated. LastRecIsHeader stays true only if
                // the next record is another header or the end of the file, which marks a
                // one-point object.
                if (code > 1000)
                {
                    DrawObject(LastRecIsHeader, isPolygon, ref myPoints, ref g, fillColor, myBrush, myPen, fxlast, fylast, minDX);
                    fxlast = fx;
                    fylast = fy;
                    myPoints.Clear();
                    myPoints.Add(new PointF(fx, fy));
                    LastRecIsHeader = true;
                    minDX = w.DXMiles;
                }
                else
                {
                    // minDX keeps the smallest home distance among the object's points, starting
                    // from the header's distance.
                    minDX = Math.Min(minDX,w.DXMiles);
                    if (code >= 0)
                    {
                        // skip points that wrap at 90 deg
                        if (!(myConfig.Projection == "C" && ((prec.lon > 90 && lastrec.lon < -90) || (prec.lon < -90 && lastrec.lon > 90))))
                            myPoints.Add(new PointF(fx, fy));
                    }
                    LastRecIsHeader = false;
                }
            }
            Marshal.FreeHGlobal(coordRecPtr);
            br.Close();
            // Flushes the last object, which no later header would have triggered.
            DrawObject(LastRecIsHeader, isPolygon, ref myPoints, ref g, fillColor, myBrush, myPen, fxlast, fylast, minDX);
            myPen.Dispose();
            if (fillColor != null)
                myBrush.Dispose();
        }

        /// <summary>
        /// A one-point object is filled as a 2-by-2 box at its header position. A polygon is filled
        /// when a fill colour was given and is always outlined; other data is drawn as a smooth
        /// curve through the points.
        /// </summary>
        private void DrawObject(bool IslastRecAHeader, bool isPolygon, ref List<PointF> myPoints, ref Graphics g, Object fillColor, Brush myBrush, Pen myPen, float LastX, float LastY, double minDX)
        {
            if (myPoints.Count == 0)
                return;
            if (IslastRecAHeader) // fill the single-point hole in one pixel
            {
                g.FillRectangle(myBrush, LastX - 1, LastY + 1, 2, -2);
                return;
            }
            if (isPolygon)
            {
                if (fillColor != null)
                {
                    // An object whose nearest point is at least 8000 miles from home lies near the
                    // map edge. In azimuthal mode such a polygon can wrap around the outer
                    // boundary. If its traced path then contains the origin, the code fills the
                    // inner disk with the traced shape clipped out, so the fill lands outside the
                    // traced outline instead of inside it.
                    if (minDX >= 8000)
                    {
                        using (GraphicsPath gp = new GraphicsPath())
                        {
                            gp.AddPolygon(myPoints.ToArray());
                            if (gp.IsVisible(0, 0)) // this hideous hack is needed because polygons
                            {                       // with vertices near the pole don't close around the pole
                                using (GraphicsPath cutout = new GraphicsPath())
                                {
                                    cutout.AddEllipse(-(float)Constants.MAX_RADIUS + mapMargin+75,(float)Constants.MAX_RADIUS - mapMargin-75, (float)(Constants.MAX_RADIUS - (mapMargin+75)) * 2, (float)(-Constants.MAX_RADIUS + (mapMargin+75)) * 2);
                                    using (Region r = new Region(gp))
                                    {
                                        g.SetClip(r, CombineMode.Exclude);
                                    }
                                    g.FillPath(myBrush, cutout);
                                    g.ResetClip();
                                }
                            }
                            else
                                g.FillPolygon(myBrush, myPoints.ToArray());
                        }
                    }
                    else
                        g.FillPolygon(myBrush, myPoints.ToArray());
                }
                // The outline is drawn over the fill for every polygon, filled or not.
                g.DrawPolygon(myPen, myPoints.ToArray());
            }
            else
            {
                g.DrawCurve(myPen, myPoints.ToArray());
            }
        }

        /// <summary>
        /// Projects each LatLon with the same formulas as xDrawMapData, but without integer
        /// truncation. The path is closed from the last point back to the first, which is used for
        /// latitude circles and the grayline.
        /// </summary>
        private GraphicsPath PlotClosedCurve(LatLon[] ll)
        {
            PointF[] pts = new PointF[ll.Length];
            if (myConfig.Projection == "A")
                for (int i = 0; i < ll.Length; i++)
                {
                    w.SetCoords(ll[i].Lat, ll[i].Lon);
                    double brg = w.Bearing * (Math.PI / 180);
                    pts[i] = new PointF((float)(w.DXMiles * Math.Sin(brg)), (float)(w.DXMiles * Math.Cos(brg)));
                }
            else
                for (int i = 0; i < ll.Length; i++)
                {
                    pts[i] = new PointF((float)ll[i].Lon, (float)ll[i].Lat);
                }
            GraphicsPath gp = new GraphicsPath();
            gp.AddClosedCurve(pts);
            return gp;
        }
        /// <summary>
        /// Same projection as PlotClosedCurve but left open, for meridians that run from pole to
        /// pole.
        /// </summary>
        private GraphicsPath PlotCurve(LatLon[] ll)
        {
            GraphicsPath gp = new GraphicsPath();
            PointF[] pts = new PointF[ll.Length];
            if (myConfig.Projection == "A")
                for (int i = 0; i < ll.Length; i++)
                {
                    w.SetCoords(ll[i].Lat, ll[i].Lon);
                    double brg = w.Bearing * (Math.PI / 180);
                    pts[i] = new PointF((float)(w.DXMiles * Math.Sin(brg)), (float)(w.DXMiles * Math.Cos(brg)));
                }
            else
                for (int i = 0; i < ll.Length; i++)
                {
                    pts[i] = new PointF((float)ll[i].Lon, (float)ll[i].Lat);
                }
            gp.AddCurve(pts);
            return gp;
        }

        private PointF PlotPoint(LatLon ll)
        {
            PointF pt;
            if (myConfig.Projection == "A")
            {
                w.SetCoords(ll.Lat, ll.Lon);
                double brg = w.Bearing * (Math.PI / 180);
                pt = new PointF((float)(w.DXMiles * Math.Sin(brg)), (float)(w.DXMiles * Math.Cos(brg)));
            }
            else
                pt = new PointF((float)ll.Lon, (float)ll.Lat);
            return pt;
        }

        /// <summary>
        /// Inside this method w is the width parameter, not the WhereItIs field; PlotPoint still
        /// uses the field. The height is negative for the flipped Y axis. For example, a point
        /// (100,200) with w = h = 10 gives origin (95,205) and size (10,-10), which covers y from
        /// 195 to 205.
        /// </summary>
        private RectangleF PlotRectangle(LatLon ll, float w, float h)
        {
            PointF pt = PlotPoint(ll);
            pt.X -= w / 2;
            pt.Y += h / 2;
            return new RectangleF(pt, new SizeF(w, -h));
        }

        /// <summary>
        /// Two diagonals of a square with side width centred on the point.
        /// </summary>
        private void DrawX(Graphics g, Pen p, LatLon ll, float width)
        {
            PointF pt = PlotPoint(ll);
            g.DrawLine(p, pt.X - width/2, pt.Y - width/2, pt.X + width/2, pt.Y + width/2);
            g.DrawLine(p, pt.X - width/2, pt.Y + width/2, pt.X + width/2, pt.Y - width/2);
        }

        #endregion

        #region Drawing the sun

        /// <summary>
        /// The designer sets this timer to 120000 ms, so the sun and shading are redrawn every two
        /// minutes.
        /// </summary>
        private void suntimer_Tick(object sender, EventArgs e)
        {
            DrawSun(false);
        }

        /// <summary>
        /// Returns early when sun drawing is off or the form is minimized. Otherwise it starts from
        /// a fresh clone of backgroundBuffer so the previous sun and shading disappear. It always
        /// applies the azimuthal transform from DrawMap.
        /// </summary>
        public void DrawSun(bool lForceDraw)
        {
            if (myConfig.DrawSun == false || this.WindowState == FormWindowState.Minimized)
                return;
            if (!suntimer.Enabled)
                suntimer.Enabled = true;

            displayBuffer.Dispose();
            displayBuffer = (Bitmap)backgroundBuffer.Clone();
            Graphics gg = Graphics.FromImage(displayBuffer);

            gg.SmoothingMode = SmoothingMode.AntiAlias;
            // set space to match the map space
            // scale and translate
            float scale = myConfig.mapPixelWidth / (myConfig.MaxDx * 2);
            gg.ScaleTransform(scale, -scale);
            gg.TranslateTransform(myConfig.MaxDx, -myConfig.MaxDx);

            // draw grayline on top
            Grayline sun = new Grayline();
            System.IO.Stream myBitmapStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(
                    "LANNONOR.LOGic.WorldMap.Images.sun.png");
            LatLon pt = sun.SunLatLon;
            using (Bitmap sunImage = new Bitmap(myBitmapStream))
                gg.DrawImage(sunImage, PlotRectangle(pt, 50 * milesPerMapPixel, 50 * milesPerMapPixel));
            myBitmapStream.Dispose();

            // The sun point is tested against the grayline curve. If the sun lies inside, the
            // curve encloses the day side, so the inner disk is filled with the curve clipped out.
            // Otherwise the curve itself is filled. Either way, the shaded region is the side
            // without the sun.
            GraphicsPath grayline = PlotClosedCurve(sun.GrayLine());
            if (grayline.IsVisible(PlotPoint(pt)))
            {
                using (GraphicsPath darkArea = new GraphicsPath())
                {
                    darkArea.AddEllipse(-(float)Constants.MAX_RADIUS + mapMargin + 75, (float)Constants.MAX_RADIUS - mapMargin - 75, (float)(Constants.MAX_RADIUS - mapMargin - 75) * 2, (float)(-Constants.MAX_RADIUS + mapMargin + 75) * 2);
                    using (Region r = new Region(PlotClosedCurve(sun.GrayLine())))
                    {
                        gg.SetClip(r, CombineMode.Exclude);
                    }
                    using (Brush b = new SolidBrush(myConfig.grayLineFillColor))
                        gg.FillPath(b, darkArea);
                    gg.ResetClip();
                }
            }
            else
            { 
                using (Brush b = new SolidBrush(myConfig.grayLineFillColor))
                    gg.FillPath(b, grayline);
            }
            grayline.Dispose();
            gg.Dispose();
            picture1.Image = displayBuffer;
            if (suntimer.Enabled == false && !lForceDraw)
                suntimer.Enabled = true;
        }
        #endregion

        #region User input handling

        /// <summary>
        /// A modulus that never returns a negative value, for example -30 mod 360 = 330, whereas
        /// the % operator alone gives -30.
        /// </summary>
        private double mod(double x, double m)
        {
            double r = x % m;
            return r < 0 ? r + m : r;
        }

        /// <summary>
        /// Pixel offsets from the picture centre are converted to miles, with Y negated so up is
        /// positive. Atan2(dx, dy) measures clockwise from north: a cursor straight right of centre
        /// gives 90 and straight left gives 270 after mod. Positions beyond MAX_RADIUS leave the
        /// text boxes as they were.
        /// </summary>
        private void picture1_MouseMove(object sender, MouseEventArgs e)
        {
            double dx = (e.X - picture1.Width / 2) * milesPerScreenPixel;
            double dy = -(e.Y - picture1.Height / 2) * milesPerScreenPixel;
            double dxy = Math.Sqrt(dx * dx + dy * dy);
            int Brg = (int)mod((Math.Atan2(dx, dy) / (Math.PI / 180)),360);
            if (dxy <= Constants.MAX_RADIUS)
            {
                if (myConfig.DXInKM)
                    dxy *= LANNONOR.Constants.KM_PER_MI;

                txtDX.Text = ((int)dxy).ToString() + (myConfig.DXInKM ? " km" : " mi");
                txtBearing.Text = Brg.ToString() + "°"; // display Easterly
            }
            else
            {
                // touching outside border;
                picture1_MouseLeave(null, null);
            }
        }

        private void picture1_MouseLeave(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Runs the settings dialog. When a redraw is needed, the home position is copied into w,
        /// the cache is rebuilt, and isResize is set so Form1_ResizeEnd repositions every spot. The
        /// sun is stopped and redrawn so colour changes show at once.
        /// </summary>
        private void btnSetup_Click(object sender, EventArgs e)
        {
            int spots = myConfig.MaxSpots;
            ConfigForm f2 = new ConfigForm();
            if (f2.ShowDialog(this) == DialogResult.OK)
            {
                toolTip1.SetToolTip(txtDX, "Distance (" + (myConfig.DXInKM ? "km)" : "mi)"));
            }
            if (f2.needToRedrawMap == true)
            {
                w.LatHere = myConfig.LatHere;
                w.LonHere = myConfig.LonHere;
                LoadMap(true);
                isResize = true;
                Form1_ResizeEnd(null, null);
            }
            ChangeSpotColorAndVisibility();
            StopSun();
            DrawSun(false);
            f2.Dispose();
        }

        /// <summary>
        /// Settings and window placement are saved on every close. In ServerMode the close is
        /// cancelled and the form is only hidden; otherwise the buffers are disposed and this
        /// thread's message loop ends.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            SystemEvents.UserPreferenceChanged -=
                new UserPreferenceChangedEventHandler(SystemEvents_UserPreferenceChanged);
            myConfig.WriteKeysToConfig();
            myWinConfig.Save();
            Visible = false;
            if (ServerMode)
            {
                e.Cancel = true;
                return;
            }
            backgroundBuffer.Dispose();
            displayBuffer.Dispose();
            Application.ExitThread();
        }

        /// <summary>
        /// Only acts once the bearing box holds a number followed by the degree sign, which
        /// picture1_MouseMove writes while the cursor is inside the disk. The number before the
        /// sign is sent as setRotorLong for a right click and as setRotor for other buttons.
        /// </summary>
        private void picture1_MouseUp(object sender, MouseEventArgs e)
        {
            string Bearing = txtBearing.Text;
            if (Bearing.Contains("°") && myConfig.SetRotor) // not while we're showing the "(undefined)" message
            {
                Double db = Convert.ToDouble(Bearing.Substring(0, Bearing.IndexOf("°")));
                if (e.Button == MouseButtons.Right)
                    _Callback.setRotorLong(db);
                else
                    _Callback.setRotor(db);
            }
        }

        /// <summary>
        /// Spot markers are hidden on the first resize event. The square side is the smaller of two
        /// values: client height minus twice the top offset, and client width minus the left offset
        /// and top offset. With the designer's 576x449 client area, top 4 and left 77, h = 441 and
        /// w = 495, giving 441x441.
        /// </summary>
        private void Form1_Resize(object sender, EventArgs e)
        {
            // keep 1:1 aspect
            if (!isResize && this.WindowState != FormWindowState.Minimized)
                foreach (Control c in picture1.Controls)
                    c.Visible = false;
            isResize = true;
            if (this.WindowState == FormWindowState.Minimized)
                oldWindowState = WindowState;
            else
            {
                int h = this.ClientRectangle.Height - picture1.Top * 2;	//form height - 2 * top (margin)
                int w = this.ClientRectangle.Width - picture1.Left - picture1.Top;
                if (h > w)
                {
                    picture1.Width = w;
                    picture1.Height = w;
                }
                else
                {
                    picture1.Width = h;
                    picture1.Height = h;
                };
                // Maximizing or restoring doesn't raise ResizeEnd, so the scale and spot positions
                // are updated here directly.
                if (this.WindowState == FormWindowState.Maximized ||
                    (this.WindowState == FormWindowState.Normal &&
                    (oldWindowState == FormWindowState.Maximized || oldWindowState == FormWindowState.Minimized)))
                {   // restore window from maximized
                    Form1_ResizeEnd(null, null);	// sets up scale etc.
                    picture1.Invalidate();			// redraw
                }
                // DrawSun returns early while minimized, so the sun is redrawn on the way back.
                if (oldWindowState == FormWindowState.Minimized)
                    DrawSun(false);
                oldWindowState = this.WindowState;
            }
        }

        /// <summary>
        /// For example, MaxDx 12000 and a 441-pixel picture give 12000/220.5, about 54.4 miles per
        /// pixel. The flag is cleared before the visibility pass, whose Invalidate lets Paint draw
        /// again.
        /// </summary>
        internal void Form1_ResizeEnd(object sender, EventArgs e)
        {
            if (isResize)
            {
                milesPerScreenPixel = (myConfig.MaxDx / (picture1.Width / 2.0));
                PlotSpots();
                isResize = false;
                ChangeSpotColorAndVisibility();
            }
        }

        private void button1_Click(object sender, EventArgs e)
        {
            _Callback.setRig(14.1, 0, "SSB");
        }

        private void button2_Click(object sender, EventArgs e)
        {
            DrawSun(false);
        }

        private void button1_Click_1(object sender, EventArgs e)
        {
            _destination.Lat = 160;
            _destination.Lon = -20;
            picture1.Invalidate();
        }

        /// <summary>
        /// Connecting lines are counted only among visible spots and stop after MaxSpots. Each line
        /// runs from spotter to spotted station and needs both markers visible. The destination
        /// line starts at the picture centre, which is the home position.
        /// </summary>
        internal void picture1_Paint(object sender, PaintEventArgs e)
        {
            if (isResize)
                return;
            if (myConfig.spotDrawConnectingLines)
            {
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                using (System.Drawing.Pen p = new System.Drawing.Pen(myConfig.spotConnectingLineColor, myConfig.spotConnectingLineWeight))
                {
                    int spotCount = 0;
                    foreach (KeyValuePair<int, spotRec> kvp in spotQueue)
                    {
                        if (kvp.Value.spotRef.Visible)
                        {
                            spotCount += 1;
                            if (spotCount > myConfig.MaxSpots)
                                break;
                            if (kvp.Value.spotByRef != null && kvp.Value.spotByRef.Visible)
                            {
                                Point ptFrom = LatLontoScreenPixels(kvp.Value.SpotByLat, kvp.Value.SpotByLon);
                                Point ptTo = LatLontoScreenPixels(kvp.Value.Lat, kvp.Value.Lon);
                                e.Graphics.DrawLine(p, ptFrom.X, ptFrom.Y, ptTo.X, ptTo.Y);
                            }
                        }
                    }
                }
            }
            if (_destination.Lat >= -90)
            {
                Pen p2 = new Pen(myConfig.DestinationLineColor, myConfig.DestinationLineWeight);
                p2.EndCap = LineCap.RoundAnchor;
                e.Graphics.DrawLine(p2, new System.Drawing.Point(picture1.Width/2, picture1.Height/2), LatLontoScreenPixels(_destination));
                p2.Dispose();
            }
        }

        private void chkSetRig_CheckedChanged(object sender, EventArgs e)
        {
            myConfig.SetRig = chkSetRig.Checked;
        }

        private void chkSetRotor_CheckedChanged(object sender, EventArgs e)
        {
            myConfig.SetRotor = chkSetRotor.Checked;
        }

        #endregion

        #region Utility functions

        /// <summary>
        /// Passes home explicitly to the four-argument SetCoords, then scales miles to pixels and
        /// offsets from the centre with Y flipped. For example, a point 1000 mi due east with 50 mi
        /// per pixel on a 441-wide picture gives x = 220 + 20 = 240 and y = 220.
        /// </summary>
        private System.Drawing.Point LatLontoScreenPixels(double Lat, double Lon)
        {
            w.SetCoords(myConfig.LatHere, myConfig.LonHere, Lat, Lon);
            double brg = w.Bearing * (Math.PI / 180); // convert degrees to radians
            int fx = (int)(w.DXMiles * Math.Sin(brg));
            int fy = (int)(w.DXMiles * Math.Cos(brg));
            fx = (int)(fx / milesPerScreenPixel);	// scale to PictureBox width and height
            fy = (int)(fy / milesPerScreenPixel);	
            fx = picture1.Width/2+fx;
            fy = picture1.Height/2-fy;
            return new System.Drawing.Point ( fx, fy);	
        }
        private System.Drawing.Point LatLontoScreenPixels(LatLon l)
        {
            return LatLontoScreenPixels(l.Lat, l.Lon);
        }

        /// <summary>
        /// The sun timer is stopped first so a tick can't run DrawSun against buffers that are
        /// being disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            this.suntimer.Enabled = false;
            backgroundBuffer?.Dispose();
            displayBuffer?.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Only window-metric changes reapply the message box font. The size is saved and restored
        /// so the font-based auto-scaling doesn't resize the window.
        /// </summary>
        private void SystemEvents_UserPreferenceChanged(object sender, UserPreferenceChangedEventArgs e)
        {
            if (e.Category == UserPreferenceCategory.Window)
            {
                Size f = Size;
                Font = SystemFonts.MessageBoxFont;
                Size = f;
            }
        }

        #region Spot Plotting

        /// <summary>
        /// Timer1 is stopped here and restarted by PlotSpots. The record is copied, and an 11-pixel
        /// marker is centred on its screen position and brought to the front. The spotter marker is
        /// created only when SpotByLat is above the -999 sentinel. Once the queue already holds 200
        /// entries, Dequeue runs before the new entry is enqueued.
        /// </summary>
        internal void addSpot(spotRec sr)
        {
            timer1.Stop();

            picture1.SuspendLayout();
            spotRec ss = sr.Copy();
            Point pt = LatLontoScreenPixels(ss.Lat, ss.Lon);
            ss.spotRef = new spot();
            ss.spotRef.Visible = myConfig.DrawSpots;
            ss.spotRef.SpotColor = myConfig.spotColor;
            ss.spotRef.Shape = spot.Shapes.Rectangle;
            ss.spotRef.Width = 11;
            ss.spotRef.Height = 11;
            ss.spotRef.CenterAt(pt);
            picture1.Controls.Add(ss.spotRef);
            picture1.Controls.SetChildIndex(ss.spotRef, 0);
            ss.spotRef.SpotTime = ss.time;
            // The tooltip shows callsign and spotter, the frequency in round-trip "R" format, and
            // a TX frequency only when it is nonzero. It also shows the mode and time, a comment
            // line only when the comment isn't empty, and the location.
            ss.spotRef.ToolTipText = String.Format("{0} (by {1})\n", ss.Call.Trim(), ss.SpotByCall.Trim())
                + String.Format("{0:R}", ss.Freq) + (ss.FreqTX != 0 ? String.Format("/{0:R}tx ", ss.FreqTX) : " ") + ss.ActualMode.Trim() + "\n" +
                String.Format("{0} ago ({1:MMM dd} {2:HH:mm:ss})\n", "{0}:{1:D2}:{2:D2}", ss.time.Date, ss.time) +
                ((ss.Comment == string.Empty) ? "" : String.Format("{0}\n", ss.Comment.Trim())) +
                ss.Location.Trim();
            ss.spotRef.MouseUp += new MouseEventHandler(spot_MouseUp);
            if (ss.SpotByLat > -999)
            {
                ss.spotByRef = new spot();
                ss.spotByRef.Visible = myConfig.DrawSpotBy;
                pt = LatLontoScreenPixels(ss.SpotByLat, ss.SpotByLon);
                ss.spotByRef.SpotColor = myConfig.spotByColor;
                ss.spotByRef.Width = 11;
                ss.spotByRef.Height = 11;
                ss.spotByRef.Shape = spot.Shapes.Rectangle;
                ss.spotByRef.CenterAt(pt);
                picture1.Controls.Add(ss.spotByRef);
                picture1.Controls.SetChildIndex(ss.spotByRef, 1);
                ss.spotByRef.ToolTipText = String.Format("{0} (spotting {1})\n", ss.SpotByCall.Trim(), ss.Call.Trim()) +
                     String.Format("{0:R}", ss.Freq) + ((ss.FreqTX != 0) ? String.Format("/{0:R}tx ", ss.FreqTX) : " ") + ss.ActualMode.Trim() + "\n" +
                    String.Format("{0} ago ({1:MMM dd} {2:HH:mm:ss})\n", "{0}:{1:D2}:{2:D2}", ss.time.Date, ss.time) +
                    ((ss.Comment == string.Empty) ? "" : String.Format("{0}\n", ss.Comment.Trim())) +
                    ss.SpotByLocation.Trim();
                ss.spotByRef.SpotTime = ss.time;
                ss.spotByRef.MouseUp += new MouseEventHandler(spot_MouseUp);
            }
            if (spotQueue.Count >= 200)
                spotQueue.Dequeue();
            spotQueue.Enqueue(ss);
            ChangeSpotColorAndVisibility();

        }

        /// <summary>
        /// The clicked spot's Key looks up its record so the rig can be tuned when Set rig is on.
        /// The event is then passed to picture1_MouseUp, which uses whatever bearing was last
        /// shown.
        /// </summary>
        void spot_MouseUp(object sender, MouseEventArgs e)
        {
            if (myConfig.SetRig == true)
            {
                spotRec sr = spotQueue[((spot)sender).Key];
                _Callback.setRig(sr.Freq, sr.FreqTX, sr.ActualMode.Trim());
            }
            picture1_MouseUp(sender, e);
        }

        /// <summary>
        /// Recentres every marker for the current scale and starts the 250 ms timer1, whose tick
        /// reruns the visibility pass.
        /// </summary>
        internal void PlotSpots()
        {
            picture1.SuspendLayout();
            foreach (KeyValuePair<int, spotRec> kvp in spotQueue)
            {
                Point pt = LatLontoScreenPixels(kvp.Value.Lat, kvp.Value.Lon);
                kvp.Value.spotRef.CenterAt(pt);
                if (kvp.Value.spotByRef != null)
                {
                    pt = LatLontoScreenPixels(kvp.Value.SpotByLat, kvp.Value.SpotByLon);
                    kvp.Value.spotByRef.CenterAt(pt);
                }
            }
            timer1.Start();
        }

        /// <summary>
        /// Spots are walked in descending key order, and only the first MaxSpots that pass the band
        /// test stay visible. A spot passes unless only the current band should be shown, it is on
        /// another band, and CurrentBand is set. For example, with MaxSpots 3 and five matching
        /// spots, the three with the highest keys are shown. A spotter marker is shown only
        /// together with its spot.
        /// </summary>
        internal void ChangeSpotColorAndVisibility()
        {
            int spotCount = 0;
            picture1.SuspendLayout();
            foreach (KeyValuePair<int, spotRec> kvp in spotQueue.OrderByDescending(x => x.Key))
            {
                kvp.Value.spotRef.SpotColor = myConfig.spotColor;
                bool SpotBandMatches = (!myConfig.ShowCurrentBandOnly == true || kvp.Value.Band == CurrentBand || CurrentBand == null);
                bool Visible = (myConfig.DrawSpots == true && (spotCount < myConfig.MaxSpots) && SpotBandMatches);
                if (Visible) 
                    spotCount += 1;
                kvp.Value.spotRef.Visible = Visible;
                if (kvp.Value.spotByRef != null)
                {
                    if (myConfig.DrawSpotBy && Visible)
                    {
                        kvp.Value.spotByRef.SpotColor = myConfig.spotByColor;
                        kvp.Value.spotByRef.Visible = true;
                    }
                    else
                        kvp.Value.spotByRef.Visible=false;
                }
            }
            picture1.ResumeLayout();
            picture1.Invalidate();
        }

        #endregion

        #endregion

        #region Form1 Events

        /// <summary>
        /// Shows the sun-free map and halts updates; the next DrawSun call re-enables the timer.
        /// </summary>
        public void StopSun()
        {
            suntimer.Enabled = false;
            picture1.Image = backgroundBuffer;
            picture1.Invalidate();
        }

        private void btnStopRotor_Click(object sender, EventArgs e)
        {
            _Callback.stopRotor();
        }

        internal MyQueue spotQueue = new MyQueue();
        private System.Windows.Forms.Button btnClear;
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.Timer timer1;
        /// <summary>
        /// The cache path is built when the form is constructed, under a "tmp" folder in the
        /// current directory at that moment.
        /// </summary>
        string CACHEFILENAME = Path.Combine(Directory.GetCurrentDirectory(), "tmp", "MapCache.png");

        /// <summary>
        /// The confirmation defaults to No. Each marker is removed from the picture box before the
        /// queue is cleared.
        /// </summary>
        private void btnClear_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show("Are you sure you want to delete all spots?", 
                                "LOGic World Map", 
                                MessageBoxButtons.YesNo, 
                                MessageBoxIcon.Question, 
                                MessageBoxDefaultButton.Button2) == DialogResult.Yes)
            {
                foreach (KeyValuePair<int,spotRec> kvp in spotQueue)
                {
                    spotRec sr = spotQueue[kvp.Key];
                    picture1.Controls.Remove(sr.spotRef);
                    if (sr.spotByRef!=null)
                        picture1.Controls.Remove(sr.spotByRef);
                }
                spotQueue.Clear();
                picture1.Invalidate();
            }
        }

        /// <summary>
        /// Stopping itself on the first tick makes timer1 a one-shot delay after spot changes.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            timer1.Stop();
            ChangeSpotColorAndVisibility(); // cleanup anything missed when window was resized
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            Help.ShowHelp(this, "LOGic.chm", HelpNavigator.Topic, "map.html");
        }
        #endregion

    }
}
