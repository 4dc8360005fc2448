namespace LANNONOR.LOGic.BandMap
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

    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      this.tabControl1 = new System.Windows.Forms.TabControl();
      this.tabPage1 = new System.Windows.Forms.TabPage();
      this.label1 = new System.Windows.Forms.Label();
      this.spnRetention = new System.Windows.Forms.NumericUpDown();
      this.btnClear = new System.Windows.Forms.Button();
      this.chkTopMost = new System.Windows.Forms.CheckBox();
      this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
      this.btnOK = new System.Windows.Forms.Button();
      this.btnCancel = new System.Windows.Forms.Button();
      this.tabControl1.SuspendLayout();
      this.tabPage1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.spnRetention)).BeginInit();
      this.SuspendLayout();
      // 
      // tabControl1
      // 
      this.tabControl1.Controls.Add(this.tabPage1);
      this.tabControl1.Location = new System.Drawing.Point(73, 6);
      this.tabControl1.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
      this.tabControl1.Name = "tabControl1";
      this.tabControl1.SelectedIndex = 0;
      this.tabControl1.Size = new System.Drawing.Size(215, 219);
      this.tabControl1.TabIndex = 2;
      // 
      // tabPage1
      // 
      this.tabPage1.Controls.Add(this.label1);
      this.tabPage1.Controls.Add(this.spnRetention);
      this.tabPage1.Controls.Add(this.btnClear);
      this.tabPage1.Controls.Add(this.chkTopMost);
      this.tabPage1.Location = new System.Drawing.Point(4, 22);
      this.tabPage1.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
      this.tabPage1.Name = "tabPage1";
      this.tabPage1.Padding = new System.Windows.Forms.Padding(2, 3, 2, 3);
      this.tabPage1.Size = new System.Drawing.Size(207, 193);
      this.tabPage1.TabIndex = 0;
      this.tabPage1.Text = "Settings";
      this.tabPage1.UseVisualStyleBackColor = true;
      // 
      // label1
      // 
      this.label1.AutoSize = true;
      this.label1.Location = new System.Drawing.Point(18, 66);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(146, 13);
      this.label1.TabIndex = 1;
      this.label1.Text = "Spot retention time in Minutes";
      // 
      // spnRetention
      // 
      this.spnRetention.DecimalPlaces = 1;
      this.spnRetention.Location = new System.Drawing.Point(21, 90);
      this.spnRetention.Maximum = new decimal(new int[] { 99, 0, 0, 0 });
      this.spnRetention.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
      this.spnRetention.Name = "spnRetention";
      this.spnRetention.Size = new System.Drawing.Size(58, 20);
      this.spnRetention.TabIndex = 2;
      this.spnRetention.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      this.spnRetention.Value = new decimal(new int[] { 1, 0, 0, 0 });
      this.spnRetention.Enter += new System.EventHandler(this.spn_Enter);
      // 
      // btnClear
      // 
      this.btnClear.Location = new System.Drawing.Point(21, 141);
      this.btnClear.Name = "btnClear";
      this.btnClear.Size = new System.Drawing.Size(58, 33);
      this.btnClear.TabIndex = 3;
      this.btnClear.Text = "Clear";
      this.toolTip1.SetToolTip(this.btnClear, "Clear all spots from grid");
      this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
      // 
      // chkTopMost
      // 
      this.chkTopMost.AutoSize = true;
      this.chkTopMost.Location = new System.Drawing.Point(21, 20);
      this.chkTopMost.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
      this.chkTopMost.Name = "chkTopMost";
      this.chkTopMost.Size = new System.Drawing.Size(98, 17);
      this.chkTopMost.TabIndex = 0;
      this.chkTopMost.Text = "Always On Top";
      this.chkTopMost.UseVisualStyleBackColor = true;
      this.chkTopMost.CheckedChanged += new System.EventHandler(this.chkTopMost_CheckedChanged);
      // 
      // toolTip1
      // 
      this.toolTip1.IsBalloon = true;
      this.toolTip1.ShowAlways = true;
      // 
      // btnOK
      // 
      this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.btnOK.Location = new System.Drawing.Point(8, 64);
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
      this.btnCancel.Location = new System.Drawing.Point(8, 105);
      this.btnCancel.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
      this.btnCancel.Name = "btnCancel";
      this.btnCancel.Size = new System.Drawing.Size(56, 30);
      this.btnCancel.TabIndex = 1;
      this.btnCancel.Text = "Cancel";
      this.btnCancel.UseVisualStyleBackColor = true;
      this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
      // 
      // ConfigForm
      // 
      this.AcceptButton = this.btnOK;
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.CancelButton = this.btnCancel;
      this.ClientSize = new System.Drawing.Size(291, 230);
      this.Controls.Add(this.btnCancel);
      this.Controls.Add(this.btnOK);
      this.Controls.Add(this.tabControl1);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
      this.Name = "ConfigForm";
      this.ShowInTaskbar = false;
      this.Text = "Band Map Setup";
      this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ConfigForm_FormClosing);
      this.Load += new System.EventHandler(this.ConfigForm_Load);
      this.tabControl1.ResumeLayout(false);
      this.tabPage1.ResumeLayout(false);
      this.tabPage1.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.spnRetention)).EndInit();
      this.ResumeLayout(false);
    }

    private System.Windows.Forms.TabControl tabControl1;
    private System.Windows.Forms.TabPage tabPage1;
    private System.Windows.Forms.ToolTip toolTip1;
    private System.Windows.Forms.Button btnOK;
    private System.Windows.Forms.Button btnCancel;
    private System.Windows.Forms.CheckBox chkTopMost;
    private System.Windows.Forms.Button btnClear;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.NumericUpDown spnRetention;
  }
}
