/*
 * Counts fully visible rows as body height divided by the first row's height, capped at RowCount.
 */
using System;
using System.Windows.Forms;

namespace LANNONOR.LOGic.BandMap
{
  public class myDataGridView : DataGridView
  {
    public int VisibleRows
    {
      get
      {
        if (RowCount == 0)
          return 0;
        return Math.Min(RowCount, (this.Height - ColumnHeadersHeight) / Rows[0].Height);
      }
    }
  }
}
