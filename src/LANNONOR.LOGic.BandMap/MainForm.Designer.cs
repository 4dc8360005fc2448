namespace LANNONOR.LOGic.BandMap
{
  partial class MainForm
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

    private void InitializeComponent()
    {
      this.bandMap1 = new LANNONOR.LOGic.BandMap.BandMap();
      this.SuspendLayout();
      // 
      // bandMap1
      // 
      this.bandMap1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.bandMap1.Name = "bandMap1";
      this.bandMap1.TabIndex = 0;
      // 
      // MainForm
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(560, 400);
      this.Controls.Add(this.bandMap1);
      this.Name = "MainForm";
      this.Text = "LOGic Band Map";
      this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
      this.Load += new System.EventHandler(this.MainForm_Load);
      this.ResumeLayout(false);
    }

    public LANNONOR.LOGic.BandMap.BandMap bandMap1;
  }
}
