/*
 * Small control that marks a station on the map. It paints a filled ellipse, rectangle, triangle
 * or diamond in SpotColor across its whole client area on a transparent background, and it can be
 * centered on a pixel. On hover or click it sets a balloon tooltip from ToolTipText, filling in
 * the hours, minutes and seconds since SpotTime. MyQueue stamps Key onto these controls and
 * disposes them when spots leave the map.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace LANNONOR.LOGic.WorldMap
{
  public class spot : UserControl
  {
    private ToolTip _tooltip;
    private string _ToolTipText;
    private DateTime _SpotTime;
    private Shapes _Shape;
    private Color _spotColor = Color.Fuchsia;
    private int _Key;

    public string ToolTipText {
      get => _ToolTipText;
      set => _ToolTipText = value;
    }
    public DateTime SpotTime {
      get => _SpotTime;
      set => _SpotTime = value;
    }

    [System.ComponentModel.Bindable(true)]
    [System.ComponentModel.Category("Appearance")]
    [System.ComponentModel.Description("Shape of the symbol")]
    [System.ComponentModel.DefaultValue(Shapes.Ellipse)]
    public Shapes Shape
    {
      get { return _Shape; }
      set { _Shape = value; Invalidate(); }
    }

    [System.ComponentModel.Bindable(true)]
    [System.ComponentModel.Category("Appearance")]
    [System.ComponentModel.Description("Color of the symbol")]
    [System.ComponentModel.DefaultValue(typeof(Color), "Fucsia")]
    public Color SpotColor
    {
      get => _spotColor;
      set => _spotColor = value;
    }
    public int Key { get => _Key; set => _Key = value; }

    /// <summary>
    /// Internal, so only code in this assembly can create spots.
    /// </summary>
    internal spot()
    {
      DoubleBuffered = true;
      InitializeComponent();
      _tooltip = new ToolTip();
      _tooltip.ShowAlways = true;
			_tooltip.IsBalloon = true;
      _tooltip.ToolTipIcon = ToolTipIcon.Info;
    }

    protected override void Dispose(bool disposing)
    {
      // The tooltip belongs to this control and is released only on explicit disposal.
      if (disposing)
        _tooltip.Dispose();
      base.Dispose(disposing);
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      // The SupportsTransparentBackColor style must be set before assigning Color.Transparent,
      // because WinForms rejects a transparent back color without it.
      SetStyle(ControlStyles.SupportsTransparentBackColor, true);
      BackColor = Color.Transparent;
      // draw the symbol
      System.Drawing.Drawing2D.SmoothingMode oldSmoothing = e.Graphics.SmoothingMode;
      e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
      // A new brush is made on each paint and disposed below, and the saved smoothing mode is
      // restored so the Graphics is left as it was found.
      SolidBrush brush = new SolidBrush(_spotColor);

      switch (_Shape)
      {
        case Shapes.Ellipse:
          e.Graphics.FillEllipse(brush, new Rectangle(0, 0, this.Width, this.Height));
          break;
        case Shapes.Rectangle:
          e.Graphics.FillRectangle(brush, new Rectangle(0, 0, this.Width, this.Height));
          break;
        case Shapes.Triangle:
          // Apex at top center, with the base along the bottom edge.
          e.Graphics.FillPolygon(brush, new Point[]{
			new Point(0,this.Height),
			new Point(this.Width/2, 0),
			new Point(this.Width, this.Height)});
          break;
        case Shapes.Diamond:
          // One point at the middle of each edge, going left, top, right, bottom.
          e.Graphics.FillPolygon(brush, new Point[]{
			new Point(0, this.Height/2),
			new Point(this.Width/2, 0),
			new Point(this.Width, this.Height/2),
			new Point(this.Width/2, this.Height)});
          break;
      }

      // dispose
      brush.Dispose();
      e.Graphics.SmoothingMode = oldSmoothing;
      
    }

    /// <summary>
    /// Uses integer halves: a 15×15 spot centered at (100, 50) gets Top 43 and Left 93.
    /// </summary>
    public void CenterAt(Point pt)
    {
      Top = pt.Y - Height / 2;
      Left = pt.X - Width / 2;
    }

    /// <summary>
    /// Controls start at 15×15 unless a size is set.
    /// </summary>
    protected override Size DefaultSize
    {
      get { return new Size(15, 15); }
    }

    public enum Shapes { Ellipse, Rectangle, Triangle, Diamond };

    private void InitializeComponent()
    {
      this.SuspendLayout();
      // 
      // spot
      // 
      this.Name = "spot";
      this.Click += spot_Click;
      this.MouseHover += spot_MouseHover;
      this.ResumeLayout(false);

    }

    private void spot_MouseHover(object sender, EventArgs e)
    {
      // ToolTipText is a format string that takes {0} hours, {1} minutes and {2} seconds since
      // SpotTime, which should be UTC to compare with UtcNow. TimeSpan.Hours drops whole days, so
      // a spot 26 hours old shows 2 hours, and a null ToolTipText makes string.Format throw.
      TimeSpan timeWas = DateTime.UtcNow.Subtract(_SpotTime);
      _tooltip.SetToolTip(this,
        string.Format( ToolTipText, timeWas.Hours, timeWas.Minutes, timeWas.Seconds));
    }

    /// <summary>
    /// A click rebuilds the same text, so the age shown is current without waiting for a hover.
    /// </summary>
    private void spot_Click(object sender, EventArgs e)
    {
      TimeSpan timeWas = DateTime.UtcNow.Subtract(_SpotTime);
      _tooltip.SetToolTip(this,
        string.Format(ToolTipText, timeWas.Hours, timeWas.Minutes, timeWas.Seconds));

    }
  }
}
