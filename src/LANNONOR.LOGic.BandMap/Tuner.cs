using System;
using System.Drawing;
using System.Windows.Forms;

namespace LANNONOR.LOGic.BandMap
{
  /// <summary>
  /// Row styles of the band map: the rig's row, and the spots within the inner and the outer tuned
  /// window (kHz either side of the rig's frequency, which is in MHz).
  /// </summary>
  public class Tuner
  {
    public DataGridViewCellStyle rigCellStyle;
    public DataGridViewCellStyle innerCellStyle;
    public DataGridViewCellStyle outerCellStyle;
    private Config c;

    public Tuner(Config config)
    {
      c = config;
      rigCellStyle = style(c.RigBackColor, c.RigForeColor);
      innerCellStyle = style(c.InnerTunedWindowBackColor, c.InnerTunedWindowForeColor);
      outerCellStyle = style(c.OuterTunedWindowBackColor, c.OuterTunedWindowForeColor);
    }

    private static DataGridViewCellStyle style(Color back, Color fore)
    {
      DataGridViewCellStyle s = new DataGridViewCellStyle();
      s.BackColor = back;
      s.ForeColor = fore;
      s.SelectionBackColor = back;
      s.SelectionForeColor = fore;
      return s;
    }

    /// <summary>
    /// The style of a spot's row with the rig on rigRecord's frequency; null for the grid's own.
    /// </summary>
    public DataGridViewCellStyle StyleFor(Spot s, Spot rigRecord)
    {
      if (s == rigRecord)
        return rigCellStyle;
      double kHz = Math.Abs(s.Freq - rigRecord.Freq) * 1000;
      if (kHz <= c.InnerTunedWindow)
        return innerCellStyle;
      if (kHz <= c.OuterTunedWindow)
        return outerCellStyle;
      return null;
    }
  }
}
