namespace LANNONOR.LOGic.BandMap
{
  partial class BandMap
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
      this.dgv = new LANNONOR.LOGic.BandMap.myDataGridView();
      this.colFreq = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.colCall = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.colAge = new LANNONOR.LOGic.BandMap.DataGridViewBarGraphColumn();
      this.colMode = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.colStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.colSpotBy = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.colTime = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.colComment = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.btnSetup = new System.Windows.Forms.Button();
      this.ageTimer = new System.Windows.Forms.Timer(this.components);
      ((System.ComponentModel.ISupportInitialize)(this.dgv)).BeginInit();
      this.SuspendLayout();
      // 
      // dgv
      // 
      this.dgv.AllowUserToAddRows = false;
      this.dgv.AllowUserToDeleteRows = false;
      this.dgv.AllowUserToResizeRows = false;
      this.dgv.AutoGenerateColumns = false;
      this.dgv.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
        this.colFreq, this.colCall, this.colAge, this.colMode, this.colStatus, this.colSpotBy, this.colTime, this.colComment});
      this.dgv.Dock = System.Windows.Forms.DockStyle.Fill;
      this.dgv.MultiSelect = false;
      this.dgv.Name = "dgv";
      this.dgv.ReadOnly = true;
      this.dgv.RowHeadersVisible = false;
      this.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
      this.dgv.TabIndex = 0;
      this.dgv.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgv_CellClick);
      this.dgv.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgv_CellFormatting);
      // 
      // colFreq
      // 
      this.colFreq.DataPropertyName = "PrettyFreq";
      this.colFreq.HeaderText = "Freq";
      this.colFreq.Name = "colFreq";
      this.colFreq.Width = 80;
      // 
      // colCall
      // 
      this.colCall.DataPropertyName = "Call";
      this.colCall.HeaderText = "Call";
      this.colCall.Name = "colCall";
      this.colCall.Width = 80;
      // 
      // colAge
      // 
      this.colAge.BarColor = System.Drawing.Color.SteelBlue;
      this.colAge.DataPropertyName = "Age";
      this.colAge.HeaderText = "Age";
      this.colAge.Name = "colAge";
      this.colAge.Width = 60;
      // 
      // colMode
      // 
      this.colMode.DataPropertyName = "ActualMode";
      this.colMode.HeaderText = "Mode";
      this.colMode.Name = "colMode";
      this.colMode.Width = 50;
      // 
      // colStatus
      // 
      this.colStatus.DataPropertyName = "AwardBandModeStatus";
      this.colStatus.HeaderText = "Status";
      this.colStatus.Name = "colStatus";
      this.colStatus.Width = 70;
      // 
      // colSpotBy
      // 
      this.colSpotBy.DataPropertyName = "SpotByCall";
      this.colSpotBy.HeaderText = "By";
      this.colSpotBy.Name = "colSpotBy";
      this.colSpotBy.Width = 70;
      // 
      // colTime
      // 
      this.colTime.DataPropertyName = "Time";
      this.colTime.HeaderText = "Time";
      this.colTime.Name = "colTime";
      this.colTime.Width = 60;
      // 
      // colComment
      // 
      this.colComment.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
      this.colComment.DataPropertyName = "Comment";
      this.colComment.HeaderText = "Comment";
      this.colComment.Name = "colComment";
      // 
      // btnSetup
      // 
      this.btnSetup.Dock = System.Windows.Forms.DockStyle.Top;
      this.btnSetup.Name = "btnSetup";
      this.btnSetup.Size = new System.Drawing.Size(560, 24);
      this.btnSetup.TabIndex = 1;
      this.btnSetup.Text = "Setup";
      this.btnSetup.UseVisualStyleBackColor = true;
      this.btnSetup.Click += new System.EventHandler(this.btnSetup_Click);
      // 
      // ageTimer
      // 
      this.ageTimer.Enabled = true;
      this.ageTimer.Interval = 1000;
      this.ageTimer.Tick += new System.EventHandler(this.ageTimer_Tick);
      // 
      // BandMap
      // 
      this.Controls.Add(this.dgv);
      this.Controls.Add(this.btnSetup);
      this.Name = "BandMap";
      this.Size = new System.Drawing.Size(560, 400);
      ((System.ComponentModel.ISupportInitialize)(this.dgv)).EndInit();
      this.ResumeLayout(false);
    }

    public LANNONOR.LOGic.BandMap.myDataGridView dgv;
    private System.Windows.Forms.DataGridViewTextBoxColumn colFreq;
    private System.Windows.Forms.DataGridViewTextBoxColumn colCall;
    private LANNONOR.LOGic.BandMap.DataGridViewBarGraphColumn colAge;
    private System.Windows.Forms.DataGridViewTextBoxColumn colMode;
    private System.Windows.Forms.DataGridViewTextBoxColumn colStatus;
    private System.Windows.Forms.DataGridViewTextBoxColumn colSpotBy;
    private System.Windows.Forms.DataGridViewTextBoxColumn colTime;
    private System.Windows.Forms.DataGridViewTextBoxColumn colComment;
    private System.Windows.Forms.Button btnSetup;
    private System.Windows.Forms.Timer ageTimer;
  }
}
