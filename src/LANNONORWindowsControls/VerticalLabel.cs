using System.Drawing;
using System.Windows.Forms;

namespace LANNONORWindowsControls
{
    /// <summary>
    /// A label whose text is drawn vertically, reading from bottom to top, centred in the control.
    /// </summary>
    public class VerticalLabel : Label
    {
        protected override void OnPaint(PaintEventArgs e)
        {
            using (var brush = new SolidBrush(Enabled ? ForeColor : SystemColors.GrayText))
            using (var format = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
            {
                e.Graphics.TranslateTransform(0, ClientSize.Height);
                e.Graphics.RotateTransform(-90);
                e.Graphics.DrawString(Text, Font, brush, new RectangleF(0, 0, ClientSize.Height, ClientSize.Width), format);
                e.Graphics.ResetTransform();
            }
        }
    }
}
