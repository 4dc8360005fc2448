using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using LANNONOR;
using LANNONOR.Config;

namespace LANNONOR.LOGic.WorldMap
{
    public partial class MainForm
    {
        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Timer suntimer;
        private System.Windows.Forms.TextBox txtDX;
        private System.Windows.Forms.TextBox txtBearing;
        private System.Windows.Forms.Button btnSetup;
        public System.Windows.Forms.PictureBox picture1;
        public System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.CheckBox chkSetRig;
        private System.Windows.Forms.CheckBox chkSetRotor;
        private System.Windows.Forms.Button btnStopRotor;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.suntimer = new System.Windows.Forms.Timer(this.components);
            this.txtDX = new System.Windows.Forms.TextBox();
            this.picture1 = new System.Windows.Forms.PictureBox();
            this.txtBearing = new System.Windows.Forms.TextBox();
            this.btnSetup = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.btnStopRotor = new System.Windows.Forms.Button();
            this.chkSetRig = new System.Windows.Forms.CheckBox();
            this.chkSetRotor = new System.Windows.Forms.CheckBox();
            this.btnClear = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.picture1)).BeginInit();
            this.SuspendLayout();
            // 
            // suntimer
            // 
            this.suntimer.Interval = 120000;
            this.suntimer.Tick += new System.EventHandler(this.suntimer_Tick);
            // 
            // txtDX
            // 
            this.txtDX.Location = new System.Drawing.Point(9, 46);
            this.txtDX.Name = "txtDX";
            this.txtDX.Size = new System.Drawing.Size(55, 20);
            this.txtDX.TabIndex = 1;
            this.toolTip1.SetToolTip(this.txtDX, "Distance");
            // 
            // picture1
            // 
            this.picture1.Location = new System.Drawing.Point(77, 4);
            this.picture1.Margin = new System.Windows.Forms.Padding(0);
            this.picture1.Name = "picture1";
            this.picture1.Size = new System.Drawing.Size(495, 437);
            this.picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picture1.TabIndex = 0;
            this.picture1.TabStop = false;
            this.picture1.Paint += new System.Windows.Forms.PaintEventHandler(this.picture1_Paint);
            this.picture1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.picture1_MouseUp);
            this.picture1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.picture1_MouseMove);
            this.picture1.MouseLeave += new System.EventHandler(this.picture1_MouseLeave);
            // 
            // txtBearing
            // 
            this.txtBearing.Location = new System.Drawing.Point(9, 20);
            this.txtBearing.Name = "txtBearing";
            this.txtBearing.Size = new System.Drawing.Size(55, 20);
            this.txtBearing.TabIndex = 0;
            this.toolTip1.SetToolTip(this.txtBearing, "Bearing");
            // 
            // btnSetup
            // 
            this.btnSetup.Location = new System.Drawing.Point(12, 273);
            this.btnSetup.Name = "btnSetup";
            this.btnSetup.Size = new System.Drawing.Size(47, 23);
            this.btnSetup.TabIndex = 5;
            this.btnSetup.Text = "Setup";
            this.btnSetup.UseVisualStyleBackColor = true;
            this.btnSetup.Click += new System.EventHandler(this.btnSetup_Click);
            // 
            // toolTip1
            // 
            this.toolTip1.IsBalloon = true;
            this.toolTip1.ShowAlways = true;
            // 
            // btnStopRotor
            // 
            this.btnStopRotor.Image = ((System.Drawing.Image)(resources.GetObject("btnStopRotor.Image")));
            this.btnStopRotor.Location = new System.Drawing.Point(13, 143);
            this.btnStopRotor.Name = "btnStopRotor";
            this.btnStopRotor.Size = new System.Drawing.Size(37, 37);
            this.btnStopRotor.TabIndex = 4;
            this.toolTip1.SetToolTip(this.btnStopRotor, "Stop rotor");
            this.btnStopRotor.UseVisualStyleBackColor = true;
            this.btnStopRotor.Click += new System.EventHandler(this.btnStopRotor_Click);
            // 
            // chkSetRig
            // 
            this.chkSetRig.AutoSize = true;
            this.chkSetRig.ForeColor = System.Drawing.Color.Snow;
            this.chkSetRig.Location = new System.Drawing.Point(7, 88);
            this.chkSetRig.Name = "chkSetRig";
            this.chkSetRig.Size = new System.Drawing.Size(56, 17);
            this.chkSetRig.TabIndex = 2;
            this.chkSetRig.Text = "Set rig";
            this.chkSetRig.UseVisualStyleBackColor = true;
            this.chkSetRig.CheckedChanged += new System.EventHandler(this.chkSetRig_CheckedChanged);
            // 
            // chkSetRotor
            // 
            this.chkSetRotor.AutoSize = true;
            this.chkSetRotor.ForeColor = System.Drawing.Color.Snow;
            this.chkSetRotor.Location = new System.Drawing.Point(7, 116);
            this.chkSetRotor.Name = "chkSetRotor";
            this.chkSetRotor.Size = new System.Drawing.Size(66, 17);
            this.chkSetRotor.TabIndex = 3;
            this.chkSetRotor.Text = "Set rotor";
            this.chkSetRotor.UseVisualStyleBackColor = true;
            this.chkSetRotor.CheckedChanged += new System.EventHandler(this.chkSetRotor_CheckedChanged);
            // 
            // btnClear
            // 
            this.btnClear.Location = new System.Drawing.Point(12, 220);
            this.btnClear.Name = "btnClear";
            this.btnClear.Size = new System.Drawing.Size(47, 22);
            this.btnClear.TabIndex = 5;
            this.btnClear.Text = "Clear";
            this.toolTip1.SetToolTip(this.btnClear, "Remove all spots");
            this.btnClear.UseVisualStyleBackColor = true;
            this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
            // 
            // btnHelp
            // 
            this.btnHelp.Location = new System.Drawing.Point(16, 331);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(36, 32);
            this.btnHelp.TabIndex = 6;
            this.btnHelp.Text = "?";
            this.toolTip1.SetToolTip(this.btnHelp, "Help");
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // timer1
            // 
            this.timer1.Interval = 250;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Black;
            this.ClientSize = new System.Drawing.Size(576, 449);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnClear);
            this.Controls.Add(this.btnStopRotor);
            this.Controls.Add(this.chkSetRotor);
            this.Controls.Add(this.chkSetRig);
            this.Controls.Add(this.btnSetup);
            this.Controls.Add(this.txtBearing);
            this.Controls.Add(this.txtDX);
            this.Controls.Add(this.picture1);
            this.Name = "MainForm";
            this.Text = "LOGic World Map";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.Form1_Load);
            this.Resize += new System.EventHandler(this.Form1_Resize);
            this.ResizeEnd += new System.EventHandler(this.Form1_ResizeEnd);
            ((System.ComponentModel.ISupportInitialize)(this.picture1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
