/*
 * Draws a grid cell as a bar with no text, its length set by the cell value relative to the owning
 * column's MaxValue. A value past the usable width is clamped and drawn with the hatched overflow
 * brush instead of the solid bar brush.
 */
using System.Windows.Forms;
using System;
using System.Drawing;

namespace LANNONOR.LOGic.BandMap
{
    public class DataGridViewBarGraphCell : DataGridViewTextBoxCell
    {
      protected override void Paint(
          Graphics graphics, 
          Rectangle clipBounds, 
          Rectangle cellBounds,
          int rowIndex,
          DataGridViewElementStates cellState, 
          object value,
          object formattedValue, 
          string errorText, 
          DataGridViewCellStyle cellStyle,
          DataGridViewAdvancedBorderStyle advancedBorderStyle,
          DataGridViewPaintParts paintParts) 
      {
        //  Call the base class method to paint the default cell appearance.
        base.Paint(graphics, clipBounds, cellBounds, rowIndex, 
             cellState, value, "", errorText, 
             cellStyle, advancedBorderStyle, paintParts);

        Decimal percent = Convert.ToDecimal(value);
          
        DataGridViewBarGraphColumn col = (DataGridViewBarGraphColumn)this.OwningColumn;

        // For example, 300 of MaxValue 600 in a 100 px cell gives 0.5×100−6 = 44; MaxValue must be
        // nonzero, since an infinite or NaN double makes Convert.ToDecimal throw.
        percent = Convert.ToDecimal(Convert.ToDouble(percent) / col.MaxValue * cellBounds.Width - 4 - 2);

        bool overflow = false;
        if (percent > (cellBounds.Width - 4 - 2))
        {
           // For example, 900 of 600 in a 100 px cell would give 144, so it is cut to 94 and
           // marked as overflow.
           percent = cellBounds.Width - 4 - 2;
           overflow = true;
        }
        
        RectangleF rect = new RectangleF(cellBounds.X + 1, cellBounds.Y + 4, Convert.ToSingle(percent), cellBounds.Height - 8);

        if (overflow)
          graphics.FillRectangle(col.overflowBrush, rect);
        else
          graphics.FillRectangle(col.barBrush, rect);

      }
    }

 

}
