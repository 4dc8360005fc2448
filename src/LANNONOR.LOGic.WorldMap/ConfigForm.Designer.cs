namespace LANNONOR.LOGic.WorldMap
{
    partial class ConfigForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConfigForm));
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.btnDraw2 = new System.Windows.Forms.Button();
            this.label6 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.chkDrawLatLonLines = new System.Windows.Forms.CheckBox();
            this.chkDXinKm = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.chkDrawSun = new System.Windows.Forms.CheckBox();
            this.chkTopMost = new System.Windows.Forms.CheckBox();
            this.btnWholeEarth = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.chkDrawRivers = new System.Windows.Forms.CheckBox();
            this.btnDraw = new System.Windows.Forms.Button();
            this.label8 = new System.Windows.Forms.Label();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.lblCurrentBand = new System.Windows.Forms.Label();
            this.chkShowCurrentBandOnly = new System.Windows.Forms.CheckBox();
            this.btnRemoveSample = new System.Windows.Forms.Button();
            this.btnDrawSampleSpots = new System.Windows.Forms.Button();
            this.spotDrawConnectingLines = new System.Windows.Forms.CheckBox();
            this.DrawSpotBy = new System.Windows.Forms.CheckBox();
            this.DrawSpots = new System.Windows.Forms.CheckBox();
            this.label7 = new System.Windows.Forms.Label();
            this.lblSpotCount = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.verticalLabel1 = new LANNONORWindowsControls.VerticalLabel();
            this.latLonColor = new BradeRia.BradeRia();
            this.equatorPrimeWeight = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.LatLonWeight = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.equatorPrimeColor = new BradeRia.BradeRia();
            this.grayLineFillColor = new BradeRia.BradeRia();
            this.spnLon = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.spnLat = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.spnMaxDxKM = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.spnMaxDx = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.destinationLineColor = new BradeRia.BradeRia();
            this.glacierFillColor = new BradeRia.BradeRia();
            this.stateBorderColor = new BradeRia.BradeRia();
            this.countryBorderColor = new BradeRia.BradeRia();
            this.landFillColor = new BradeRia.BradeRia();
            this.waterfillcolor = new BradeRia.BradeRia();
            this.destinationLineWeight = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.spotConnectingColor = new BradeRia.BradeRia();
            this.spotByColor = new BradeRia.BradeRia();
            this.spotColor = new BradeRia.BradeRia();
            this.spotConnectingLineWeight = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.maxSpots = new LANNONORWindowsControls.LANNONORNumericUpDown();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.tabPage2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.equatorPrimeWeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.LatLonWeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnLon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnLat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnMaxDxKM)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnMaxDx)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.destinationLineWeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spotConnectingLineWeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.maxSpots)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Location = new System.Drawing.Point(73, 6);
            this.tabControl1.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(455, 410);
            this.tabControl1.TabIndex = 0;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.btnDraw2);
            this.tabPage1.Controls.Add(this.verticalLabel1);
            this.tabPage1.Controls.Add(this.latLonColor);
            this.tabPage1.Controls.Add(this.equatorPrimeWeight);
            this.tabPage1.Controls.Add(this.LatLonWeight);
            this.tabPage1.Controls.Add(this.equatorPrimeColor);
            this.tabPage1.Controls.Add(this.grayLineFillColor);
            this.tabPage1.Controls.Add(this.label6);
            this.tabPage1.Controls.Add(this.spnLon);
            this.tabPage1.Controls.Add(this.label5);
            this.tabPage1.Controls.Add(this.spnLat);
            this.tabPage1.Controls.Add(this.label4);
            this.tabPage1.Controls.Add(this.chkDrawLatLonLines);
            this.tabPage1.Controls.Add(this.chkDXinKm);
            this.tabPage1.Controls.Add(this.label2);
            this.tabPage1.Controls.Add(this.chkDrawSun);
            this.tabPage1.Controls.Add(this.chkTopMost);
            this.tabPage1.Controls.Add(this.spnMaxDxKM);
            this.tabPage1.Controls.Add(this.btnWholeEarth);
            this.tabPage1.Controls.Add(this.label1);
            this.tabPage1.Controls.Add(this.spnMaxDx);
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.tabPage1.Size = new System.Drawing.Size(447, 384);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "Features";
            this.tabPage1.UseVisualStyleBackColor = true;
            this.tabPage1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.ConfigForm_MouseMove);
            // 
            // btnDraw2
            // 
            this.btnDraw2.Location = new System.Drawing.Point(58, 346);
            this.btnDraw2.Name = "btnDraw2";
            this.btnDraw2.Size = new System.Drawing.Size(67, 24);
            this.btnDraw2.TabIndex = 21;
            this.btnDraw2.Text = "Draw";
            this.toolTip1.SetToolTip(this.btnDraw2, resources.GetString("btnDraw2.ToolTip"));
            this.btnDraw2.UseVisualStyleBackColor = true;
            this.btnDraw2.Click += new System.EventHandler(this.btnDraw_Click);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(76, 116);
            this.label6.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(25, 13);
            this.label6.TabIndex = 12;
            this.label6.Text = "Lon";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(76, 91);
            this.label5.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(22, 13);
            this.label5.TabIndex = 10;
            this.label5.Text = "Lat";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(6, 91);
            this.label4.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(62, 13);
            this.label4.TabIndex = 8;
            this.label4.Text = "Map Center";
            // 
            // chkDrawLatLonLines
            // 
            this.chkDrawLatLonLines.AutoSize = true;
            this.chkDrawLatLonLines.Location = new System.Drawing.Point(9, 173);
            this.chkDrawLatLonLines.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.chkDrawLatLonLines.Name = "chkDrawLatLonLines";
            this.chkDrawLatLonLines.Size = new System.Drawing.Size(116, 17);
            this.chkDrawLatLonLines.TabIndex = 6;
            this.chkDrawLatLonLines.Text = "Draw Lat/Lon lines";
            this.chkDrawLatLonLines.UseVisualStyleBackColor = true;
            this.chkDrawLatLonLines.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // chkDXinKm
            // 
            this.chkDXinKm.AutoSize = true;
            this.chkDXinKm.Location = new System.Drawing.Point(167, 56);
            this.chkDXinKm.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.chkDXinKm.Name = "chkDXinKm";
            this.chkDXinKm.Size = new System.Drawing.Size(133, 17);
            this.chkDXinKm.TabIndex = 3;
            this.chkDXinKm.Text = "Show DX in Kilometers";
            this.chkDXinKm.UseVisualStyleBackColor = true;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(64, 58);
            this.label2.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(22, 13);
            this.label2.TabIndex = 6;
            this.label2.Text = "Km";
            // 
            // chkDrawSun
            // 
            this.chkDrawSun.AutoSize = true;
            this.chkDrawSun.Location = new System.Drawing.Point(272, 89);
            this.chkDrawSun.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.chkDrawSun.Name = "chkDrawSun";
            this.chkDrawSun.Size = new System.Drawing.Size(134, 17);
            this.chkDrawSun.TabIndex = 12;
            this.chkDrawSun.Text = "Draw sun and gray line";
            this.chkDrawSun.UseVisualStyleBackColor = true;
            this.chkDrawSun.Click += new System.EventHandler(this.chkDrawSun_Click);
            // 
            // chkTopMost
            // 
            this.chkTopMost.AutoSize = true;
            this.chkTopMost.Location = new System.Drawing.Point(308, 30);
            this.chkTopMost.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.chkTopMost.Name = "chkTopMost";
            this.chkTopMost.Size = new System.Drawing.Size(98, 17);
            this.chkTopMost.TabIndex = 11;
            this.chkTopMost.Text = "Always On Top";
            this.chkTopMost.UseVisualStyleBackColor = true;
            // 
            // btnWholeEarth
            // 
            this.btnWholeEarth.Location = new System.Drawing.Point(162, 27);
            this.btnWholeEarth.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.btnWholeEarth.Name = "btnWholeEarth";
            this.btnWholeEarth.Size = new System.Drawing.Size(85, 23);
            this.btnWholeEarth.TabIndex = 2;
            this.btnWholeEarth.Text = "Whole Earth";
            this.btnWholeEarth.UseVisualStyleBackColor = true;
            this.btnWholeEarth.Click += new System.EventHandler(this.cmdWholeEarth_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 30);
            this.label1.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(72, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Max DX Miles";
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.chkDrawRivers);
            this.tabPage3.Controls.Add(this.btnDraw);
            this.tabPage3.Controls.Add(this.label8);
            this.tabPage3.Controls.Add(this.destinationLineColor);
            this.tabPage3.Controls.Add(this.glacierFillColor);
            this.tabPage3.Controls.Add(this.stateBorderColor);
            this.tabPage3.Controls.Add(this.countryBorderColor);
            this.tabPage3.Controls.Add(this.landFillColor);
            this.tabPage3.Controls.Add(this.waterfillcolor);
            this.tabPage3.Controls.Add(this.destinationLineWeight);
            this.tabPage3.Location = new System.Drawing.Point(4, 22);
            this.tabPage3.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new System.Drawing.Size(447, 384);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "Colors";
            this.tabPage3.UseVisualStyleBackColor = true;
            this.tabPage3.MouseMove += new System.Windows.Forms.MouseEventHandler(this.ConfigForm_MouseMove);
            // 
            // chkDrawRivers
            // 
            this.chkDrawRivers.AutoSize = true;
            this.chkDrawRivers.Location = new System.Drawing.Point(24, 49);
            this.chkDrawRivers.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.chkDrawRivers.Name = "chkDrawRivers";
            this.chkDrawRivers.Size = new System.Drawing.Size(84, 17);
            this.chkDrawRivers.TabIndex = 1;
            this.chkDrawRivers.Text = "Draw Rivers";
            this.chkDrawRivers.UseVisualStyleBackColor = true;
            this.chkDrawRivers.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // btnDraw
            // 
            this.btnDraw.Location = new System.Drawing.Point(60, 351);
            this.btnDraw.Name = "btnDraw";
            this.btnDraw.Size = new System.Drawing.Size(67, 24);
            this.btnDraw.TabIndex = 17;
            this.btnDraw.Text = "Draw";
            this.btnDraw.UseVisualStyleBackColor = true;
            this.btnDraw.EnabledChanged += new System.EventHandler(this.btnDraw_EnabledChanged);
            this.btnDraw.Click += new System.EventHandler(this.btnDraw_Click);
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(295, 158);
            this.label8.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(120, 13);
            this.label8.TabIndex = 7;
            this.label8.Text = "Destination Line Weight";
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.lblCurrentBand);
            this.tabPage2.Controls.Add(this.chkShowCurrentBandOnly);
            this.tabPage2.Controls.Add(this.btnRemoveSample);
            this.tabPage2.Controls.Add(this.btnDrawSampleSpots);
            this.tabPage2.Controls.Add(this.spotDrawConnectingLines);
            this.tabPage2.Controls.Add(this.DrawSpotBy);
            this.tabPage2.Controls.Add(this.DrawSpots);
            this.tabPage2.Controls.Add(this.label7);
            this.tabPage2.Controls.Add(this.lblSpotCount);
            this.tabPage2.Controls.Add(this.label3);
            this.tabPage2.Controls.Add(this.spotConnectingColor);
            this.tabPage2.Controls.Add(this.spotByColor);
            this.tabPage2.Controls.Add(this.spotColor);
            this.tabPage2.Controls.Add(this.spotConnectingLineWeight);
            this.tabPage2.Controls.Add(this.maxSpots);
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.tabPage2.Size = new System.Drawing.Size(447, 384);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Spots";
            this.tabPage2.UseVisualStyleBackColor = true;
            this.tabPage2.Enter += new System.EventHandler(this.tabPage2_Enter);
            // 
            // lblCurrentBand
            // 
            this.lblCurrentBand.AutoSize = true;
            this.lblCurrentBand.Location = new System.Drawing.Point(353, 167);
            this.lblCurrentBand.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblCurrentBand.Name = "lblCurrentBand";
            this.lblCurrentBand.Size = new System.Drawing.Size(67, 13);
            this.lblCurrentBand.TabIndex = 24;
            this.lblCurrentBand.Text = "current band";
            this.lblCurrentBand.Click += new System.EventHandler(this.lblCurrentBand_Click);
            // 
            // chkShowCurrentBandOnly
            // 
            this.chkShowCurrentBandOnly.AutoSize = true;
            this.chkShowCurrentBandOnly.Location = new System.Drawing.Point(211, 166);
            this.chkShowCurrentBandOnly.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.chkShowCurrentBandOnly.Name = "chkShowCurrentBandOnly";
            this.chkShowCurrentBandOnly.Size = new System.Drawing.Size(138, 17);
            this.chkShowCurrentBandOnly.TabIndex = 23;
            this.chkShowCurrentBandOnly.Text = "Show current band only";
            this.chkShowCurrentBandOnly.UseVisualStyleBackColor = true;
            this.chkShowCurrentBandOnly.CheckedChanged += new System.EventHandler(this.chkShowCurrentBandOnly_CheckedChanged);
            // 
            // btnRemoveSample
            // 
            this.btnRemoveSample.Location = new System.Drawing.Point(254, 312);
            this.btnRemoveSample.Name = "btnRemoveSample";
            this.btnRemoveSample.Size = new System.Drawing.Size(127, 32);
            this.btnRemoveSample.TabIndex = 10;
            this.btnRemoveSample.Text = "Remove sample spots";
            this.btnRemoveSample.UseVisualStyleBackColor = true;
            this.btnRemoveSample.Click += new System.EventHandler(this.btnRemoveSample_Click);
            // 
            // btnDrawSampleSpots
            // 
            this.btnDrawSampleSpots.Location = new System.Drawing.Point(254, 274);
            this.btnDrawSampleSpots.Name = "btnDrawSampleSpots";
            this.btnDrawSampleSpots.Size = new System.Drawing.Size(127, 32);
            this.btnDrawSampleSpots.TabIndex = 9;
            this.btnDrawSampleSpots.Text = "Draw sample spots";
            this.toolTip1.SetToolTip(this.btnDrawSampleSpots, "If there are no spots plotted on the map, click here to \r\ncreate a few sample spots to observe while changing \r\nspot colors and line weight");
            this.btnDrawSampleSpots.UseVisualStyleBackColor = true;
            this.btnDrawSampleSpots.Click += new System.EventHandler(this.btnDrawSampleSpots_Click);
            // 
            // spotDrawConnectingLines
            // 
            this.spotDrawConnectingLines.AutoSize = true;
            this.spotDrawConnectingLines.Location = new System.Drawing.Point(211, 113);
            this.spotDrawConnectingLines.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spotDrawConnectingLines.Name = "spotDrawConnectingLines";
            this.spotDrawConnectingLines.Size = new System.Drawing.Size(131, 17);
            this.spotDrawConnectingLines.TabIndex = 6;
            this.spotDrawConnectingLines.Text = "Draw connecting lines";
            this.spotDrawConnectingLines.UseVisualStyleBackColor = true;
            this.spotDrawConnectingLines.CheckStateChanged += new System.EventHandler(this.spotDrawConnectingLines_CheckStateChanged);
            // 
            // DrawSpotBy
            // 
            this.DrawSpotBy.AutoSize = true;
            this.DrawSpotBy.Location = new System.Drawing.Point(211, 90);
            this.DrawSpotBy.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.DrawSpotBy.Name = "DrawSpotBy";
            this.DrawSpotBy.Size = new System.Drawing.Size(88, 17);
            this.DrawSpotBy.TabIndex = 5;
            this.DrawSpotBy.Text = "Draw spot by";
            this.DrawSpotBy.UseVisualStyleBackColor = true;
            this.DrawSpotBy.CheckedChanged += new System.EventHandler(this.DrawSpotBy_CheckedChanged);
            this.DrawSpotBy.Click += new System.EventHandler(this.DrawSpotBy_Click);
            // 
            // DrawSpots
            // 
            this.DrawSpots.AutoSize = true;
            this.DrawSpots.Location = new System.Drawing.Point(211, 66);
            this.DrawSpots.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.DrawSpots.Name = "DrawSpots";
            this.DrawSpots.Size = new System.Drawing.Size(79, 17);
            this.DrawSpots.TabIndex = 4;
            this.DrawSpots.Text = "Draw spots";
            this.DrawSpots.UseVisualStyleBackColor = true;
            this.DrawSpots.CheckedChanged += new System.EventHandler(this.DrawSpots_CheckedChanged);
            this.DrawSpots.Click += new System.EventHandler(this.DrawSpots_Click);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(212, 215);
            this.label7.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(121, 13);
            this.label7.TabIndex = 7;
            this.label7.Text = "Connecting Line Weight";
            // 
            // lblSpotCount
            // 
            this.lblSpotCount.AutoSize = true;
            this.lblSpotCount.Location = new System.Drawing.Point(217, 22);
            this.lblSpotCount.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblSpotCount.Name = "lblSpotCount";
            this.lblSpotCount.Size = new System.Drawing.Size(119, 13);
            this.lblSpotCount.TabIndex = 6;
            this.lblSpotCount.Text = " spots currently in buffer";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(17, 22);
            this.label3.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(102, 13);
            this.label3.TabIndex = 3;
            this.label3.Text = "Max spots to display";
            // 
            // toolTip1
            // 
            this.toolTip1.IsBalloon = true;
            this.toolTip1.ShowAlways = true;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(12, 64);
            this.btnOK.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(56, 30);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(12, 105);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(56, 30);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // verticalLabel1
            // 
            this.verticalLabel1.BackColor = System.Drawing.Color.White;
            this.verticalLabel1.Location = new System.Drawing.Point(201, 98);
            this.verticalLabel1.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.verticalLabel1.Name = "verticalLabel1";
            this.verticalLabel1.Size = new System.Drawing.Size(18, 108);
            this.verticalLabel1.TabIndex = 20;
            this.verticalLabel1.Text = "Line weight";
            // 
            // latLonColor
            // 
            this.latLonColor.AutoSize = true;
            this.latLonColor.BackColor = System.Drawing.SystemColors.Control;
            this.latLonColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.latLonColor.Color = System.Drawing.Color.Empty;
            this.latLonColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.latLonColor.Location = new System.Drawing.Point(9, 274);
            this.latLonColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.latLonColor.Name = "latLonColor";
            this.latLonColor.ResetColor = null;
            this.latLonColor.Size = new System.Drawing.Size(165, 62);
            this.latLonColor.SupportsTransparency = true;
            this.latLonColor.TabIndex = 9;
            this.latLonColor.Text = "Lat/lon color";
            this.latLonColor.ResetClicked += new System.EventHandler(this.mapfeature_Click);
            // 
            // equatorPrimeWeight
            // 
            this.equatorPrimeWeight.AutoSize = true;
            this.equatorPrimeWeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.equatorPrimeWeight.Location = new System.Drawing.Point(192, 217);
            this.equatorPrimeWeight.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.equatorPrimeWeight.Maximum = new decimal(new int[] {
            12,
            0,
            0,
            0});
            this.equatorPrimeWeight.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.equatorPrimeWeight.Name = "equatorPrimeWeight";
            this.equatorPrimeWeight.Size = new System.Drawing.Size(41, 20);
            this.equatorPrimeWeight.TabIndex = 8;
            this.equatorPrimeWeight.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.equatorPrimeWeight.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // LatLonWeight
            // 
            this.LatLonWeight.AutoSize = true;
            this.LatLonWeight.Location = new System.Drawing.Point(193, 295);
            this.LatLonWeight.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.LatLonWeight.Maximum = new decimal(new int[] {
            12,
            0,
            0,
            0});
            this.LatLonWeight.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.LatLonWeight.Name = "LatLonWeight";
            this.LatLonWeight.Size = new System.Drawing.Size(41, 20);
            this.LatLonWeight.TabIndex = 10;
            this.LatLonWeight.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.LatLonWeight.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // equatorPrimeColor
            // 
            this.equatorPrimeColor.AutoSize = true;
            this.equatorPrimeColor.BackColor = System.Drawing.SystemColors.Control;
            this.equatorPrimeColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.equatorPrimeColor.Color = System.Drawing.Color.SeaGreen;
            this.equatorPrimeColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.equatorPrimeColor.Location = new System.Drawing.Point(9, 196);
            this.equatorPrimeColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.equatorPrimeColor.Name = "equatorPrimeColor";
            this.equatorPrimeColor.ResetColor = null;
            this.equatorPrimeColor.Size = new System.Drawing.Size(165, 62);
            this.equatorPrimeColor.SupportsTransparency = true;
            this.equatorPrimeColor.TabIndex = 7;
            this.equatorPrimeColor.Text = "Equator/Prime Meridian color";
            this.equatorPrimeColor.ResetClicked += new System.EventHandler(this.mapfeature_Click);
            this.equatorPrimeColor.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // grayLineFillColor
            // 
            this.grayLineFillColor.AutoSize = true;
            this.grayLineFillColor.BackColor = System.Drawing.SystemColors.Control;
            this.grayLineFillColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.grayLineFillColor.Color = System.Drawing.Color.SeaGreen;
            this.grayLineFillColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grayLineFillColor.Location = new System.Drawing.Point(272, 112);
            this.grayLineFillColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.grayLineFillColor.Name = "grayLineFillColor";
            this.grayLineFillColor.ResetColor = null;
            this.grayLineFillColor.Size = new System.Drawing.Size(165, 62);
            this.grayLineFillColor.SupportsTransparency = true;
            this.grayLineFillColor.TabIndex = 13;
            this.grayLineFillColor.Text = "Darkness color";
            this.grayLineFillColor.ResetClicked += new System.EventHandler(this.grayLineFillColor_Click);
            this.grayLineFillColor.Click += new System.EventHandler(this.grayLineFillColor_Click);
            // 
            // spnLon
            // 
            this.spnLon.DecimalPlaces = 4;
            this.spnLon.Location = new System.Drawing.Point(104, 116);
            this.spnLon.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spnLon.Maximum = new decimal(new int[] {
            180,
            0,
            0,
            0});
            this.spnLon.Minimum = new decimal(new int[] {
            180,
            0,
            0,
            -2147483648});
            this.spnLon.Name = "spnLon";
            this.spnLon.Size = new System.Drawing.Size(68, 20);
            this.spnLon.TabIndex = 5;
            this.spnLon.Leave += new System.EventHandler(this.spnLatLon_Leave);
            // 
            // spnLat
            // 
            this.spnLat.DecimalPlaces = 4;
            this.spnLat.Location = new System.Drawing.Point(104, 90);
            this.spnLat.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spnLat.Maximum = new decimal(new int[] {
            90,
            0,
            0,
            0});
            this.spnLat.Minimum = new decimal(new int[] {
            90,
            0,
            0,
            -2147483648});
            this.spnLat.Name = "spnLat";
            this.spnLat.Size = new System.Drawing.Size(68, 20);
            this.spnLat.TabIndex = 4;
            this.spnLat.Leave += new System.EventHandler(this.spnLatLon_Leave);
            // 
            // spnMaxDxKM
            // 
            this.spnMaxDxKM.Increment = new decimal(new int[] {
            500,
            0,
            0,
            0});
            this.spnMaxDxKM.Location = new System.Drawing.Point(92, 53);
            this.spnMaxDxKM.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spnMaxDxKM.Maximum = new decimal(new int[] {
            20018,
            0,
            0,
            0});
            this.spnMaxDxKM.Minimum = new decimal(new int[] {
            160,
            0,
            0,
            0});
            this.spnMaxDxKM.Name = "spnMaxDxKM";
            this.spnMaxDxKM.Size = new System.Drawing.Size(62, 20);
            this.spnMaxDxKM.TabIndex = 1;
            this.spnMaxDxKM.Value = new decimal(new int[] {
            161,
            0,
            0,
            0});
            this.spnMaxDxKM.Leave += new System.EventHandler(this.spnMaxDxKM_Leave);
            // 
            // spnMaxDx
            // 
            this.spnMaxDx.Increment = new decimal(new int[] {
            500,
            0,
            0,
            0});
            this.spnMaxDx.Location = new System.Drawing.Point(92, 27);
            this.spnMaxDx.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spnMaxDx.Maximum = new decimal(new int[] {
            12438,
            0,
            0,
            0});
            this.spnMaxDx.Minimum = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.spnMaxDx.Name = "spnMaxDx";
            this.spnMaxDx.Size = new System.Drawing.Size(62, 20);
            this.spnMaxDx.TabIndex = 0;
            this.spnMaxDx.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.spnMaxDx.Leave += new System.EventHandler(this.spnMaxDx_Leave);
            // 
            // destinationLineColor
            // 
            this.destinationLineColor.AutoSize = true;
            this.destinationLineColor.BackColor = System.Drawing.SystemColors.Control;
            this.destinationLineColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.destinationLineColor.Color = System.Drawing.Color.SeaGreen;
            this.destinationLineColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.destinationLineColor.Location = new System.Drawing.Point(250, 79);
            this.destinationLineColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.destinationLineColor.Name = "destinationLineColor";
            this.destinationLineColor.ResetColor = null;
            this.destinationLineColor.Size = new System.Drawing.Size(165, 62);
            this.destinationLineColor.SupportsTransparency = true;
            this.destinationLineColor.TabIndex = 6;
            this.destinationLineColor.Text = "Destination line color";
            this.destinationLineColor.Click += new System.EventHandler(this.destinationLineColor_Click);
            // 
            // glacierFillColor
            // 
            this.glacierFillColor.AutoSize = true;
            this.glacierFillColor.BackColor = System.Drawing.SystemColors.Control;
            this.glacierFillColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.glacierFillColor.Color = System.Drawing.Color.SeaGreen;
            this.glacierFillColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.glacierFillColor.Location = new System.Drawing.Point(14, 283);
            this.glacierFillColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.glacierFillColor.Name = "glacierFillColor";
            this.glacierFillColor.ResetColor = null;
            this.glacierFillColor.Size = new System.Drawing.Size(165, 62);
            this.glacierFillColor.TabIndex = 5;
            this.glacierFillColor.Text = "Glacier color";
            this.glacierFillColor.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // stateBorderColor
            // 
            this.stateBorderColor.AutoSize = true;
            this.stateBorderColor.BackColor = System.Drawing.SystemColors.Control;
            this.stateBorderColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.stateBorderColor.Color = System.Drawing.Color.SeaGreen;
            this.stateBorderColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.stateBorderColor.Location = new System.Drawing.Point(14, 214);
            this.stateBorderColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.stateBorderColor.Name = "stateBorderColor";
            this.stateBorderColor.ResetColor = null;
            this.stateBorderColor.Size = new System.Drawing.Size(165, 62);
            this.stateBorderColor.SupportsTransparency = true;
            this.stateBorderColor.TabIndex = 4;
            this.stateBorderColor.Text = "State Border Color";
            this.stateBorderColor.ValueChanged += new BradeRia.BradeRia.ValueChangedEventHandler(this.ValueChanged_NeedToRedraw);
            this.stateBorderColor.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // countryBorderColor
            // 
            this.countryBorderColor.AutoSize = true;
            this.countryBorderColor.BackColor = System.Drawing.SystemColors.Control;
            this.countryBorderColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.countryBorderColor.Color = System.Drawing.Color.SeaGreen;
            this.countryBorderColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.countryBorderColor.Location = new System.Drawing.Point(14, 146);
            this.countryBorderColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.countryBorderColor.Name = "countryBorderColor";
            this.countryBorderColor.ResetColor = null;
            this.countryBorderColor.Size = new System.Drawing.Size(165, 62);
            this.countryBorderColor.SupportsTransparency = true;
            this.countryBorderColor.TabIndex = 3;
            this.countryBorderColor.Text = "Country border color";
            this.countryBorderColor.ValueChanged += new BradeRia.BradeRia.ValueChangedEventHandler(this.ValueChanged_NeedToRedraw);
            this.countryBorderColor.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // landFillColor
            // 
            this.landFillColor.AutoSize = true;
            this.landFillColor.BackColor = System.Drawing.SystemColors.Control;
            this.landFillColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.landFillColor.Color = System.Drawing.Color.SeaGreen;
            this.landFillColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.landFillColor.Location = new System.Drawing.Point(14, 79);
            this.landFillColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.landFillColor.Name = "landFillColor";
            this.landFillColor.ResetColor = null;
            this.landFillColor.Size = new System.Drawing.Size(165, 62);
            this.landFillColor.TabIndex = 2;
            this.landFillColor.Text = "Land color";
            this.landFillColor.ValueChanged += new BradeRia.BradeRia.ValueChangedEventHandler(this.ValueChanged_NeedToRedraw);
            this.landFillColor.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // waterfillcolor
            // 
            this.waterfillcolor.AutoSize = true;
            this.waterfillcolor.BackColor = System.Drawing.SystemColors.Control;
            this.waterfillcolor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.waterfillcolor.Color = System.Drawing.Color.SeaGreen;
            this.waterfillcolor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.waterfillcolor.Location = new System.Drawing.Point(14, 12);
            this.waterfillcolor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.waterfillcolor.Name = "waterfillcolor";
            this.waterfillcolor.ResetColor = null;
            this.waterfillcolor.Size = new System.Drawing.Size(165, 62);
            this.waterfillcolor.TabIndex = 0;
            this.waterfillcolor.Text = "Water color";
            this.waterfillcolor.ValueChanged += new BradeRia.BradeRia.ValueChangedEventHandler(this.ValueChanged_NeedToRedraw);
            this.waterfillcolor.Click += new System.EventHandler(this.mapfeature_Click);
            // 
            // destinationLineWeight
            // 
            this.destinationLineWeight.Location = new System.Drawing.Point(298, 182);
            this.destinationLineWeight.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.destinationLineWeight.Maximum = new decimal(new int[] {
            12,
            0,
            0,
            0});
            this.destinationLineWeight.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.destinationLineWeight.Name = "destinationLineWeight";
            this.destinationLineWeight.Size = new System.Drawing.Size(41, 20);
            this.destinationLineWeight.TabIndex = 8;
            this.destinationLineWeight.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.destinationLineWeight.Click += new System.EventHandler(this.destinationLineColor_Click);
            // 
            // spotConnectingColor
            // 
            this.spotConnectingColor.AutoSize = true;
            this.spotConnectingColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.spotConnectingColor.Color = System.Drawing.Color.Empty;
            this.spotConnectingColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.spotConnectingColor.Location = new System.Drawing.Point(20, 205);
            this.spotConnectingColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spotConnectingColor.Name = "spotConnectingColor";
            this.spotConnectingColor.ResetColor = null;
            this.spotConnectingColor.Size = new System.Drawing.Size(165, 62);
            this.spotConnectingColor.SupportsTransparency = true;
            this.spotConnectingColor.TabIndex = 3;
            this.spotConnectingColor.Text = "Connecting Line color";
            this.spotConnectingColor.ResetClicked += new System.EventHandler(this.spotConnectingColor_ResetClicked);
            this.spotConnectingColor.Click += new System.EventHandler(this.spotConnectingColor_Click);
            // 
            // spotByColor
            // 
            this.spotByColor.AutoSize = true;
            this.spotByColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.spotByColor.Color = System.Drawing.Color.Empty;
            this.spotByColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.spotByColor.Location = new System.Drawing.Point(20, 121);
            this.spotByColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spotByColor.Name = "spotByColor";
            this.spotByColor.ResetColor = null;
            this.spotByColor.Size = new System.Drawing.Size(165, 62);
            this.spotByColor.SupportsTransparency = true;
            this.spotByColor.TabIndex = 2;
            this.spotByColor.Text = "Spot By color";
            this.spotByColor.Click += new System.EventHandler(this.spotColor_ValueChanged);
            // 
            // spotColor
            // 
            this.spotColor.AutoSize = true;
            this.spotColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.spotColor.Color = System.Drawing.Color.Empty;
            this.spotColor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.spotColor.Location = new System.Drawing.Point(20, 53);
            this.spotColor.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spotColor.Name = "spotColor";
            this.spotColor.ResetColor = null;
            this.spotColor.Size = new System.Drawing.Size(165, 62);
            this.spotColor.SupportsTransparency = true;
            this.spotColor.TabIndex = 1;
            this.spotColor.Text = "Spot color";
            this.spotColor.Click += new System.EventHandler(this.spotColor_ValueChanged);
            // 
            // spotConnectingLineWeight
            // 
            this.spotConnectingLineWeight.Location = new System.Drawing.Point(216, 238);
            this.spotConnectingLineWeight.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.spotConnectingLineWeight.Maximum = new decimal(new int[] {
            12,
            0,
            0,
            0});
            this.spotConnectingLineWeight.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.spotConnectingLineWeight.Name = "spotConnectingLineWeight";
            this.spotConnectingLineWeight.Size = new System.Drawing.Size(41, 20);
            this.spotConnectingLineWeight.TabIndex = 8;
            this.spotConnectingLineWeight.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.spotConnectingLineWeight.Click += new System.EventHandler(this.spotConnectingColor_Click);
            // 
            // maxSpots
            // 
            this.maxSpots.Location = new System.Drawing.Point(126, 17);
            this.maxSpots.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.maxSpots.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.maxSpots.Name = "maxSpots";
            this.maxSpots.Size = new System.Drawing.Size(47, 20);
            this.maxSpots.TabIndex = 0;
            this.maxSpots.Value = new decimal(new int[] {
            25,
            0,
            0,
            0});
            this.maxSpots.ValueChanged += new System.EventHandler(this.maxSpots_ValueChanged);
            // 
            // ConfigForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(534, 423);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.tabControl1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.Name = "ConfigForm";
            this.ShowInTaskbar = false;
            this.Text = "Map Setup";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ConfigForm_FormClosing);
            this.Load += new System.EventHandler(this.ConfigForm_Load);
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage1.PerformLayout();
            this.tabPage3.ResumeLayout(false);
            this.tabPage3.PerformLayout();
            this.tabPage2.ResumeLayout(false);
            this.tabPage2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.equatorPrimeWeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.LatLonWeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnLon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnLat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnMaxDxKM)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spnMaxDx)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.destinationLineWeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spotConnectingLineWeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.maxSpots)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.Label label1;
        private LANNONORWindowsControls.LANNONORNumericUpDown spnMaxDx;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Button btnWholeEarth;
        private LANNONORWindowsControls.LANNONORNumericUpDown spnMaxDxKM;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.CheckBox chkTopMost;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox chkDrawSun;
        private System.Windows.Forms.CheckBox chkDXinKm;
        private System.Windows.Forms.Label label3;
        private LANNONORWindowsControls.LANNONORNumericUpDown maxSpots;
        private System.Windows.Forms.CheckBox chkDrawLatLonLines;
        private System.Windows.Forms.TabPage tabPage3;
        private BradeRia.BradeRia waterfillcolor;
        private System.Windows.Forms.Label label6;
        private LANNONORWindowsControls.LANNONORNumericUpDown spnLon;
        private System.Windows.Forms.Label label5;
        private LANNONORWindowsControls.LANNONORNumericUpDown spnLat;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label lblSpotCount;
        private BradeRia.BradeRia spotByColor;
        private BradeRia.BradeRia spotColor;
        private System.Windows.Forms.Label label7;
        private LANNONORWindowsControls.LANNONORNumericUpDown spotConnectingLineWeight;
        private BradeRia.BradeRia spotConnectingColor;
        private BradeRia.BradeRia grayLineFillColor;
        private System.Windows.Forms.CheckBox spotDrawConnectingLines;
        private System.Windows.Forms.CheckBox DrawSpotBy;
        private System.Windows.Forms.CheckBox DrawSpots;
        private BradeRia.BradeRia glacierFillColor;
        private BradeRia.BradeRia stateBorderColor;
        private BradeRia.BradeRia countryBorderColor;
        private BradeRia.BradeRia landFillColor;
        private BradeRia.BradeRia equatorPrimeColor;
        private LANNONORWindowsControls.LANNONORNumericUpDown LatLonWeight;
        private LANNONORWindowsControls.LANNONORNumericUpDown equatorPrimeWeight;
        private BradeRia.BradeRia latLonColor;
        private LANNONORWindowsControls.VerticalLabel verticalLabel1;
        private System.Windows.Forms.Button btnDrawSampleSpots;
        private System.Windows.Forms.Button btnRemoveSample;
        private System.Windows.Forms.Label label8;
        private LANNONORWindowsControls.LANNONORNumericUpDown destinationLineWeight;
        private BradeRia.BradeRia destinationLineColor;
        private System.Windows.Forms.Button btnDraw;
        private System.Windows.Forms.CheckBox chkDrawRivers;
        private System.Windows.Forms.Button btnDraw2;
        private System.Windows.Forms.CheckBox chkShowCurrentBandOnly;
        private System.Windows.Forms.Label lblCurrentBand;
    }
}
