/*
 * Provides two Windows Forms controls for choosing serial-port settings. PromptLine lets the user
 * pick the DTR or RTS line with a pair of radio buttons. PromptPort is a two-column combo box
 * listing COM ports next to their error text. Each control keeps its own selection and raises
 * SelectionChanged with a null sender when that selection changes. At runtime PromptPort fills its
 * list in the constructor from a port pool, with a "(none)" row at index 0. When a chosen or
 * restored port is in error or missing, it falls back to that row, records ErrorMsg and can pop up
 * a balloon tooltip.
 */
namespace ComPortControls
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Two radio buttons in one group box, so checking one clears the other; the chosen line is
    /// kept in _value.
    /// </summary>
    public class PromptLine : UserControl
    {
        public PromptLine()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// The setter only checks a button, and the button's CheckedChanged handler then updates
        /// _value and raises SelectionChanged before _value is overwritten here. For none, both
        /// buttons are cleared; any other enum value leaves the buttons unchanged and is only
        /// stored.
        /// </summary>
        public LANNONOR.ComPort.SerialLines Value
        {
            get
            {
                return this._value;
            }
            set
            {
                switch (value)
                {
                    case LANNONOR.ComPort.SerialLines.none:
                        this.dtr.Checked = false;
                        this.rts.Checked = false;
                        break;

                    case LANNONOR.ComPort.SerialLines.DTR:
                        this.dtr.Checked = true;
                        break;

                    case LANNONOR.ComPort.SerialLines.RTS:
                        this.rts.Checked = true;
                        break;
                }

                this._value = value;
            }
        }

        /// <summary>
        /// Runs on both check and uncheck, so switching from DTR to RTS raises SelectionChanged
        /// once for each button. Only the check updates _value, which stops an uncheck from
        /// overwriting the newly chosen line.
        /// </summary>
        private void DTR_CheckedChanged(object sender, EventArgs e)
        {
            if (this.dtr.Checked)
            {
                this._value = LANNONOR.ComPort.SerialLines.DTR;
            }

            if (this.SelectionChanged != null)
            {
                this.SelectionChanged(null, EventArgs.Empty);
            }
        }

        private void rts_CheckedChanged(object sender, EventArgs e)
        {
            if (this.rts.Checked)
            {
                this._value = LANNONOR.ComPort.SerialLines.RTS;
            }

            if (this.SelectionChanged != null)
            {
                this.SelectionChanged(null, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Shared by both controls' SelectionChanged events; senders are always passed as null.
        /// </summary>
        public delegate void SelectionChangedHandler(object sender, EventArgs e);

        public event SelectionChangedHandler SelectionChanged;

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton rts;
        private System.Windows.Forms.RadioButton dtr;
        private LANNONOR.ComPort.SerialLines _value;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // The components container is only disposed for managed disposal; base cleanup always
            // runs.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// This method is required for Windows Forms designer support.
        /// Do not change the method contents inside the source code editor. The Forms designer might
        /// not be able to load this method if it was changed manually.
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.rts = new System.Windows.Forms.RadioButton();
            this.dtr = new System.Windows.Forms.RadioButton();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();

            // groupBox1
            this.groupBox1.Controls.Add(this.rts);
            this.groupBox1.Controls.Add(this.dtr);
            this.groupBox1.Location = new System.Drawing.Point(1, -6);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(62, 54);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;

            // rts
            this.rts.Location = new System.Drawing.Point(6, 31);
            this.rts.Name = "rts";
            this.rts.Size = new System.Drawing.Size(54, 17);
            this.rts.TabIndex = 1;
            this.rts.TabStop = true;
            this.rts.Text = "RTS";
            this.rts.UseVisualStyleBackColor = true;
            this.rts.CheckedChanged += new System.EventHandler(this.rts_CheckedChanged);

            // dtr
            this.dtr.Location = new System.Drawing.Point(6, 10);
            this.dtr.Name = "dtr";
            this.dtr.Size = new System.Drawing.Size(54, 17);
            this.dtr.TabIndex = 0;
            this.dtr.TabStop = true;
            this.dtr.Text = "DTR";
            this.dtr.UseVisualStyleBackColor = true;
            this.dtr.CheckedChanged += new System.EventHandler(this.DTR_CheckedChanged);

            // PromptLine
            this.Controls.Add(this.groupBox1);
            this.Margin = new System.Windows.Forms.Padding(1);
            this.Name = "PromptLine";
            this.Size = new System.Drawing.Size(66, 53);
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }

    /// <summary>
    /// Each row's Text is a port name and its first sub item is that port's error text; an empty
    /// error text marks a usable port.
    /// </summary>
    public class PromptPort : vbAccelerator.Components.Controls.IconComboBox
    {
        private string _ToolTipTitle = "Com port error";

        private LANNONOR.ToolTip.ManualToolTip.ttIconType _ToolTipIconType = LANNONOR.ToolTip.ManualToolTip.ttIconType.TTIconError;

        /// <summary>
        /// Set by the PortName setter and the selection handler, and read through ErrorMsg.
        /// </summary>
        private string _errorMsg = string.Empty;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// The closed box stays 70 pixels wide, but the drop-down is 615 wide so the 550-pixel
        /// error column can be read.
        /// </summary>
        public PromptPort()
        {
            this.InitializeComponent();

            this.Width = 70;
            this.DropDownWidth = 615;
            this.DropDownHeight = 500;
            this.IntegralHeight = true;
            this.DropDownStyle = ComboBoxStyle.DropDownList;

            // The list is only built at runtime, so the designer shows an empty box and never
            // queries ports.
            if (LicenseManager.UsageMode == LicenseUsageMode.Runtime)
            {
                // Column 0 already exists in the base control; the added column becomes index 1
                // for the error text.
                this.Columns[0].ColumnWidth = 65;

                vbAccelerator.Components.Controls.IconComboBoxColumn column = new vbAccelerator.Components.Controls.IconComboBoxColumn();

                this.Columns.Add(column);

                this.Columns[1].ColumnWidth = 550;

                // Index 0 is the placeholder row (blank name, "(none)" as sub item) that PortName
                // and the selection handler fall back to.
                vbAccelerator.Components.Controls.IconComboItem comboItem = new vbAccelerator.Components.Controls.IconComboItem();

                vbAccelerator.Components.Controls.IconComboSubItem comboSubItem = new vbAccelerator.Components.Controls.IconComboSubItem();

                comboItem.Text = string.Empty;
                comboSubItem.Text = "(none)";

                comboItem.SubItems.Add(comboSubItem);

                this.Items.Add(comboItem);

                LANNONOR.ComPort.Pool cp = new LANNONOR.ComPort.Pool();

                // Port info is loaded only if the pool has not loaded it already.
                if (cp.PortInfo == null)
                {
                    cp.LoadPortInfo();
                }

                foreach (LANNONOR.ComPort.PortStatusClass port in cp.PortInfo)
                {
                    comboItem = new vbAccelerator.Components.Controls.IconComboItem();
                    comboItem.Text = port.name;

                    comboSubItem = new vbAccelerator.Components.Controls.IconComboSubItem();
                    comboSubItem.Text = port.ErrorStatus;

                    comboItem.SubItems.Add(comboSubItem);

                    this.Items.Add(comboItem);
                }
            }
        }
        [DefaultValue("Com port error")]
        public string ToolTipTitle
        {
            get
            {
                return this._ToolTipTitle;
            }

            set
            {
                this._ToolTipTitle = value;
            }
        }

        [DefaultValue(LANNONOR.ToolTip.ManualToolTip.ttIconType.TTIconError)]
        public LANNONOR.ToolTip.ManualToolTip.ttIconType ToolTipIconType
        {
            get
            {
                return this._ToolTipIconType;
            }

            set
            {
                this._ToolTipIconType = value;
            }
        }

        public LANNONOR.ToolTip.ManualToolTip ToolTip = new LANNONOR.ToolTip.ManualToolTip();

        /// <summary>
        /// Does nothing in design mode. Otherwise it rebuilds the tooltip with the current title
        /// and icon and shows it at offset (20, 10) on this control.
        /// </summary>
        public void SetToolTip(string s)
        {
            if (!this.DesignMode)
            {
                this.ToolTip.Title = this._ToolTipTitle;
                this.ToolTip.TipText = s;
                this.ToolTip.PopupOnDemand = true;
                this.ToolTip.Icon = this._ToolTipIconType;

                this.ToolTip.MaxWidth = 200;
                this.ToolTip.CreateToolTip(this);
                this.ToolTip.Show(20, 10, this);
            }
        }

        /// <summary>
        /// Choosing the placeholder just notifies listeners.
        /// </summary>
        private void PromptPort_SelectedValueChanged(object sender, EventArgs e)
        {
            if (this.SelectedIndex == 0)
            {
                if (this.SelectionChanged != null)
                {
                    this.SelectionChanged.Invoke(null, EventArgs.Empty);
                }

                return;
            }

            // SubItems[0] is the error column text for the selected port.
            string error = this.SelectedItem.SubItems[0].ToString();

            this._errorMsg = string.Empty;

            // A port with error text cannot be kept, so the box reverts to the placeholder and
            // always shows the tooltip. AssignErrorToolTip only governs the PortName setter.
            if (!string.IsNullOrEmpty(error) && error != "(none)")
            {
                string choice = this.SelectedItem.ToString();

                this._errorMsg = choice + " is not available.\n\n" + error;

                this.SelectedIndex = 0;

                this.SetToolTip(this._errorMsg);
            }

            if (this.SelectionChanged != null)
            {
                this.SelectionChanged.Invoke(null, EventArgs.Empty);
            }
        }

        public delegate void SelectionChangedHandler(object sender, EventArgs e);

        public event SelectionChangedHandler SelectionChanged;

        /// <summary>
        /// The getter returns the selected row's string form, or an empty string when nothing is
        /// selected.
        /// </summary>
        public string PortName
        {
            get
            {
                if (this.SelectedIndex != -1)
                {
                    return this.Items[this.SelectedIndex].ToString();
                }

                return string.Empty;
            }

            set
            {
                if (this.DesignMode)
                {
                    return;
                }

                // The message is cleared first, so ErrorMsg stays empty whenever the requested
                // port is selected cleanly.
                this._errorMsg = string.Empty;

                // Null or empty selects the placeholder; the count check covers a list that was
                // never filled.
                if (string.IsNullOrEmpty(value))
                {
                    if (this.Items.Count > 0)
                    {
                        this.SelectedIndex = 0;
                    }

                    return;
                }

                for (int ix = 0; ix < this.Items.Count; ix++)
                {
                    if (this.Items[ix].ToString() == value)
                    {
                        // For example, if COM3's error column reads "in use", setting "COM3"
                        // selects index 0. ErrorMsg then begins "Previous choice COM3 was
                        // deselected…" and ends with "in use".
                        if (!string.IsNullOrEmpty(this.GetItem(ix).SubItems[0].ToString()))
                        {
                            this._errorMsg = "Previous choice " + this.Items[ix].ToString() + " was deselected because it is now in an error state.\n\n" + this.GetItem(ix).SubItems[0].ToString();

                            // The message is set before selecting index 0. The handler's index-0
                            // path returns before clearing _errorMsg, so the message survives.
                            this.SelectedIndex = 0;

                            if (this._AssignErrorToolTip)
                            {
                                this.SetToolTip(this._errorMsg);
                            }
                        }
                        else
                        {
                            this.SelectedIndex = ix;
                        }

                        return;
                    }
                }

                // No row matched the name, so the port is treated as removed and the placeholder
                // is selected.
                this.SelectedIndex = 0;

                this._errorMsg = "Previous choice " + value + " was deselected because it is no longer installed";
                if (this._AssignErrorToolTip)
                {
                    this.SetToolTip(this._errorMsg);
                }
            }
        }

        /// <summary>
        /// Holds the message from the last PortName assignment or failed user pick; it is empty
        /// after a successful selection.
        /// </summary>
        public string ErrorMsg
        {
            get
            {
                return this._errorMsg;
            }
        }

        /// <summary>
        /// When false, PortName still records ErrorMsg but shows no tooltip.
        /// </summary>
        private bool _AssignErrorToolTip = false;

        [DefaultValue(false)]
        public bool AssignErrorToolTip
        {
            get
            {
                return this._AssignErrorToolTip;
            }

            set
            {
                this._AssignErrorToolTip = value;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();

            // PromptPort
            this.Size = new System.Drawing.Size(70, 21);

            this.SelectedValueChanged += new System.EventHandler(this.PromptPort_SelectedValueChanged);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
