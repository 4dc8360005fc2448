/*
 * PictureBox subclass that adds a PaintEnabled flag, true by default; its OnPaint override hands
 * painting straight to PictureBox.
 */
using System.Windows.Forms;

namespace LANNONOR.LOGic.WorldMap
{
  public class myPictureBox : PictureBox
  {
    private bool _paintEnabled = true;
    public myPictureBox()
    {

    }

    public bool PaintEnabled { get => _paintEnabled; set => _paintEnabled = value; }

    protected override void OnPaint(PaintEventArgs e)
    {
        base.OnPaint(e);
    }
  }
}
