namespace LANNONOR.LOGic.BandMap
{
  partial class progressStatus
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
      this.lblFulfilled = new System.Windows.Forms.Label();
      this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
      this.lblRequested = new System.Windows.Forms.Label();
      this.lblWorked = new System.Windows.Forms.Label();
      this.lblUnworked = new System.Windows.Forms.Label();
      this.SuspendLayout();
      // 
      // lblFulfilled
      // 
      this.lblFulfilled.AutoSize = true;
      this.lblFulfilled.BackColor = System.Drawing.Color.Transparent;
      this.lblFulfilled.Font = new System.Drawing.Font("Wingdings", 21.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(2)));
      this.lblFulfilled.ForeColor = System.Drawing.Color.ForestGreen;
      this.lblFulfilled.Location = new System.Drawing.Point(1, 0);
      this.lblFulfilled.Name = "lblFulfilled";
      this.lblFulfilled.Size = new System.Drawing.Size(35, 32);
      this.lblFulfilled.TabIndex = 0;
      this.lblFulfilled.Text = "C";
      this.toolTip1.SetToolTip(this.lblFulfilled, "Confirmed");
      // 
      // toolTip1
      // 
      this.toolTip1.IsBalloon = true;
      this.toolTip1.ToolTipTitle = "Awards Progress Status";
      // 
      // lblRequested
      // 
      this.lblRequested.AutoSize = true;
      this.lblRequested.BackColor = System.Drawing.Color.Transparent;
      this.lblRequested.Font = new System.Drawing.Font("Wingdings", 21.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(2)));
      this.lblRequested.ForeColor = System.Drawing.Color.Red;
      this.lblRequested.Location = new System.Drawing.Point(1, 1);
      this.lblRequested.Name = "lblRequested";
      this.lblRequested.Size = new System.Drawing.Size(35, 32);
      this.lblRequested.TabIndex = 1;
      this.lblRequested.Text = "C";
      this.toolTip1.SetToolTip(this.lblRequested, "QSL Requested");
      // 
      // lblWorked
      // 
      this.lblWorked.AutoSize = true;
      this.lblWorked.BackColor = System.Drawing.Color.Transparent;
      this.lblWorked.Font = new System.Drawing.Font("Wingdings", 21.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(2)));
      this.lblWorked.Location = new System.Drawing.Point(1, 0);
      this.lblWorked.Name = "lblWorked";
      this.lblWorked.Size = new System.Drawing.Size(38, 32);
      this.lblWorked.TabIndex = 2;
      this.lblWorked.Text = "ü";
      this.toolTip1.SetToolTip(this.lblWorked, "Worked, not confimed and no QSL requested");
      // 
      // lblUnworked
      // 
      this.lblUnworked.AutoSize = true;
      this.lblUnworked.BackColor = System.Drawing.Color.Transparent;
      this.lblUnworked.Font = new System.Drawing.Font("Microsoft Sans Serif", 18F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.lblUnworked.ForeColor = System.Drawing.Color.Red;
      this.lblUnworked.Location = new System.Drawing.Point(6, 1);
      this.lblUnworked.Name = "lblUnworked";
      this.lblUnworked.Size = new System.Drawing.Size(30, 29);
      this.lblUnworked.TabIndex = 3;
      this.lblUnworked.Text = "X";
      this.toolTip1.SetToolTip(this.lblUnworked, "Unworked");
      // 
      // progressStatus
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.Color.Transparent;
      this.Controls.Add(this.lblUnworked);
      this.Controls.Add(this.lblWorked);
      this.Controls.Add(this.lblRequested);
      this.Controls.Add(this.lblFulfilled);
      this.Name = "progressStatus";
      this.Size = new System.Drawing.Size(40, 36);
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    private System.Windows.Forms.Label lblFulfilled;
    private System.Windows.Forms.ToolTip toolTip1;
    private System.Windows.Forms.Label lblRequested;
    private System.Windows.Forms.Label lblWorked;
    private System.Windows.Forms.Label lblUnworked;
  }
}
