/*
 * Grid column whose cells are bar graphs; it owns the two brushes they paint with and the MaxValue
 * that scales them.
 */
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace LANNONOR.LOGic.BandMap
{
    public class DataGridViewBarGraphColumn : DataGridViewColumn
    {
        private Color _BarColor;
        public int MaxValue;

        /// <summary>
        /// Both brushes start red; only BarColor changes the solid one, so overflow stays red
        /// hatching.
        /// </summary>
        internal HatchBrush overflowBrush = new HatchBrush(HatchStyle.DiagonalCross, Color.Red);
        internal SolidBrush barBrush = new SolidBrush(Color.Red);
     
        public DataGridViewBarGraphColumn()
        {
            this.CellTemplate = new DataGridViewBarGraphCell();
            this.ReadOnly = true;
        }

        public Color BarColor
        {
          get {return _BarColor;}
          set  {
            _BarColor = value;
            barBrush.Color = _BarColor;
          }
        }
   
        protected override void Dispose(bool disposing)
        {
            // The brushes belong to the column and are freed together with it.
            overflowBrush.Dispose();
            barBrush.Dispose();
            base.Dispose(disposing);
        }
     
    }
  
}
