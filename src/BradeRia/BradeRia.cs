/*
 * A color-picking user control made of a caption label, a swatch panel that opens a ColorDialog
 * when clicked, an optional alpha slider and an optional Reset button. The chosen color lives in
 * _color. The dialog, slider and reset handlers each update it, mark Changed, repaint the swatch,
 * raise ValueChanged and end by raising the control's own Click. The slider and the checkered
 * background appear only while SupportsTransparency is true, and the Reset button only while
 * ResetColor has a value. panel1_Paint draws the swatch from _color.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using BradeRia.Properties;

namespace BradeRia
{
    public class BradeRia : UserControl
    {
        public delegate void ValueChangedEventHandler(object sender, EventArgs e);

        public delegate void delResetClicked(object sender, EventArgs e);

        private IContainer components;

        private Label label1;

        private Panel panel1;

        private Button btnReset;

        private ToolTip toolTip1;

        private TrackBar trackBar1;

        /// <summary>
        /// Current value including alpha; panel1_Paint fills the swatch with it.
        /// </summary>
        private Color _color;

        private bool _changed;

        private bool _SupportsTransparency;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Bindable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        private Color? _resetColor = null;

        /// <summary>
        /// Text is passed through to the caption label, so the control itself stores no text.
        /// </summary>
        [Browsable(true)]
        [Bindable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text
        {
            get
            {
                return label1.Text;
            }
            set
            {
                label1.Text = value;
            }
        }

        [Browsable(true)]
        [Bindable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public Color Color
        {
            get
            {
                return _color;
            }
            // Setting this in code updates the swatch and slider but does not set Changed or raise
            // ValueChanged. The slider's range is 0 to 255, so any alpha fits.
            set
            {
                _color = value;
                panel1.BackColor = value;
                trackBar1.Value = _color.A;
            }
        }

        public Color? ResetColor
        {
            get
            {
                return _resetColor;
            }
            // A null value hides the Reset button, so btnReset_Click is never reached while
            // ResetColor is empty.
            set
            {
                _resetColor = value;
                btnReset.Visible = value.HasValue;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Bindable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DefaultValue(false)]
        [Browsable(true)]
        public bool Changed
        {
            get
            {
                return _changed;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Bindable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DefaultValue(false)]
        [Browsable(true)]
        public bool SupportsTransparency
        {
            get
            {
                return _SupportsTransparency;
            }
            set
            {
                _SupportsTransparency = value;
                trackBar1.Visible = value;
                if (value)
                {
                    panel1.BackgroundImage = Resources.Transparent_Background;
                }
                else
                {
                    panel1.BackgroundImage = null;
                }
            }
        }

        public BradeRia()
        {
            InitializeComponent();
            label1.Parent = this;
            // _SupportsTransparency is still false here, so the swatch starts without the
            // checkered image until the property is set.
            if (_SupportsTransparency)
            {
                panel1.BackgroundImage = Resources.Transparent_Background;
            }
            else
            {
                panel1.BackgroundImage = null;
            }
        }

        public event ValueChangedEventHandler ValueChanged;

        /// <summary>
        /// Always reports this control as sender, whatever sender is passed in.
        /// </summary>
        protected virtual void OnValueChanged(object sender, EventArgs e)
        {
            if (this.ValueChanged != null)
            {
                this.ValueChanged(this, e);
            }
        }

        public event EventHandler ResetClicked;

        /// <summary>
        /// Forwards the given sender, which is the Reset button when called from btnReset_Click.
        /// </summary>
        protected virtual void OnResetClicked(object sender, EventArgs e)
        {
            if (this.ResetClicked != null)
            {
                this.ResetClicked(sender, e);
            }
        }

        private void panel1_Click(object sender, EventArgs e)
        {
            ColorDialog colorDialog1;
            colorDialog1 = new ColorDialog();
            colorDialog1.Color = panel1.BackColor;
            // ColorDialog custom colors are Win32 COLORREF values laid out as 0x00BBGGRR, so pure
            // red (255,0,0) becomes 255 and pure blue becomes 16711680.
            colorDialog1.CustomColors = new int[1] { colorDialog1.Color.B * 256 * 256 + colorDialog1.Color.G * 256 + colorDialog1.Color.R };
            if (colorDialog1.ShowDialog() != DialogResult.Cancel)
            {
                // The dialog has no alpha, so the slider's current value becomes the new color's
                // alpha.
                this._color = Color.FromArgb(trackBar1.Value, colorDialog1.Color.R, colorDialog1.Color.G, colorDialog1.Color.B);
                this.panel1.BackColor = this._color;
                this.panel1.Invalidate();
                this._changed = true;
                this.OnValueChanged(this, new System.EventArgs());
                this.OnClick(e);
            }
        }

        private void btnReset_Click(object sender, EventArgs e)
        {
            this._changed = true;
            this._color = ResetColor.Value;
            this.panel1.BackColor = this._color;
            // Keeps the slider matched to the reset color's alpha; setting Value in code does not
            // fire Scroll.
            this.trackBar1.Value = ResetColor.Value.A;
            this.panel1.Invalidate();
            this.OnValueChanged(this, new EventArgs());
            this.OnResetClicked(sender, e);
            this.OnClick(e);
        }

        private void panel1_Paint(object sender, PaintEventArgs e)
        {
            Graphics graphics = e.Graphics;
            SmoothingMode smoothingMode = graphics.SmoothingMode;
            graphics.SmoothingMode = SmoothingMode.AntiAlias;
            SolidBrush solidBrush = new SolidBrush(_color);
            // The fill starts at (10,10), leaving a 10-pixel strip of checkered background visible
            // at the top and left. For a 58x148 panel the rectangle is 10,10,48,138.
            if (SupportsTransparency)
            {
                graphics.FillRectangle(solidBrush, new Rectangle(10, 10, panel1.Width - 10, panel1.Height - 10));
            }
            else
            {
                // Oversized by a pixel on each side so the opaque fill covers the panel edge to
                // edge.
                graphics.FillRectangle(solidBrush, new Rectangle(-1, -1, panel1.Width + 1, panel1.Height + 1));
            }
            solidBrush.Dispose();
            // Restores the smoothing mode because the Graphics object belongs to the shared paint
            // pass.
            graphics.SmoothingMode = smoothingMode;
        }

        private void trackBar1_Scroll(object sender, EventArgs e)
        {
            // Keeps the current RGB and swaps in the slider's alpha, so red at slider 128 becomes
            // ARGB (128,255,0,0).
            _color = Color.FromArgb(trackBar1.Value, Color.R, Color.G, Color.B);
            _changed = true;
            panel1.Invalidate();
            OnValueChanged(this, new System.EventArgs());
            OnClick(e);
        }

        /// <summary>
        /// Base default size, which InitializeComponent replaces with 162x148.
        /// </summary>
        protected override Size DefaultSize
        {
            get
            {
                return new Size(164, 62);
            }
        }

        private void BradeRia_Click(object sender, System.EventArgs e)
        {
        }

        protected override void Dispose(bool disposing)
        {
            // components owns the tooltip; base.Dispose handles the child controls.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            label1 = new System.Windows.Forms.Label();
            panel1 = new System.Windows.Forms.Panel();
            btnReset = new System.Windows.Forms.Button();
            toolTip1 = new System.Windows.Forms.ToolTip(components);
            trackBar1 = new System.Windows.Forms.TrackBar();
            panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)trackBar1).BeginInit();
            SuspendLayout();
            label1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            label1.BackColor = System.Drawing.Color.Transparent;
            label1.ImageAlign = System.Drawing.ContentAlignment.TopRight;
            label1.Location = new System.Drawing.Point(14, 6);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(85, 26);
            label1.TabIndex = 0;
            label1.Text = "label";
            label1.TextAlign = System.Drawing.ContentAlignment.TopRight;
            panel1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            panel1.Controls.Add(btnReset);
            panel1.Location = new System.Drawing.Point(104, 0);
            panel1.Name = "panel1";
            panel1.Size = new System.Drawing.Size(58, 148);
            panel1.TabIndex = 1;
            toolTip1.SetToolTip(panel1, "Click to change color");
            panel1.Click += new System.EventHandler(panel1_Click);
            panel1.Paint += new System.Windows.Forms.PaintEventHandler(panel1_Paint);
            btnReset.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            btnReset.Font = new System.Drawing.Font("Microsoft Sans Serif", 6.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
            btnReset.Location = new System.Drawing.Point(16, 126);
            btnReset.Margin = new System.Windows.Forms.Padding(0);
            btnReset.Name = "btnReset";
            btnReset.Size = new System.Drawing.Size(40, 20);
            btnReset.TabIndex = 0;
            btnReset.Text = "Reset";
            toolTip1.SetToolTip(btnReset, "Click to reset to default color");
            btnReset.UseVisualStyleBackColor = true;
            btnReset.Visible = false;
            btnReset.Click += new System.EventHandler(btnReset_Click);
            toolTip1.IsBalloon = true;
            trackBar1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            trackBar1.AutoSize = false;
            trackBar1.Location = new System.Drawing.Point(0, 124);
            trackBar1.Maximum = 255;
            trackBar1.Name = "trackBar1";
            trackBar1.Size = new System.Drawing.Size(98, 21);
            trackBar1.TabIndex = 2;
            trackBar1.TickFrequency = 0;
            trackBar1.TickStyle = System.Windows.Forms.TickStyle.None;
            toolTip1.SetToolTip(trackBar1, "Set transparency");
            trackBar1.Visible = false;
            trackBar1.Scroll += new System.EventHandler(trackBar1_Scroll);
            base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            base.AutoSize = true;
            base.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            base.Controls.Add(label1);
            base.Controls.Add(trackBar1);
            base.Controls.Add(panel1);
            base.DoubleBuffered = true;
            base.Name = "BradeRia";
            base.Size = new System.Drawing.Size(162, 148);
            base.Click += new System.EventHandler(BradeRia_Click);
            panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)trackBar1).EndInit();
            ResumeLayout(false);
        }
    }
}
