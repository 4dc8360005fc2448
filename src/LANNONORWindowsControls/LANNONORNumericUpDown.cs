using System;
using System.Windows.Forms;

namespace LANNONORWindowsControls
{
    /// <summary>
    /// A NumericUpDown that tells a user's edit from a value set by code: Changed turns true when
    /// the user types into it or steps it with the buttons, keys or wheel, and is cleared each time
    /// the control is entered, so a Leave handler sees whether this visit changed it.
    /// </summary>
    public class LANNONORNumericUpDown : NumericUpDown
    {
        public bool Changed { get; private set; }

        protected override void OnEnter(EventArgs e)
        {
            Changed = false;
            base.OnEnter(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (!e.Handled)
                Changed = true;
        }

        public override void UpButton()
        {
            Changed = true;
            base.UpButton();
        }

        public override void DownButton()
        {
            Changed = true;
            base.DownButton();
        }
    }
}
