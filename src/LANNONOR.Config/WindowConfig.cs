using System.Drawing;
using System.Windows.Forms;

namespace LANNONOR.Config
{
    /// <summary>
    /// Keeps a form's bounds and always-on-top in a settings file, in a section named after the
    /// form's class, so several forms can share one file. They are restored when this is made.
    /// </summary>
    public class WindowConfig
    {
        private class Bounds : LANNONORConfig
        {
            public int Left;
            public int Top;
            public int Width;
            public int Height;
            public bool TopMost;
        }

        private readonly Form form;
        private readonly Bounds bounds = new Bounds();

        public WindowConfig(string file, Form form)
        {
            this.form = form;
            bounds.SetConfigurationFileName(file);
            bounds.SetConfigurationSection(form.GetType().Name);
            Rectangle r = form.Bounds;
            bounds.Left = r.Left; bounds.Top = r.Top; bounds.Width = r.Width; bounds.Height = r.Height;
            bounds.TopMost = form.TopMost;
            bounds.ReadKeysFromConfig();
            form.Bounds = new Rectangle(bounds.Left, bounds.Top, bounds.Width, bounds.Height);
            form.TopMost = bounds.TopMost;
        }

        public void Save()
        {
            Rectangle r = form.WindowState == FormWindowState.Normal ? form.Bounds : form.RestoreBounds;
            bounds.Left = r.Left; bounds.Top = r.Top; bounds.Width = r.Width; bounds.Height = r.Height;
            bounds.TopMost = form.TopMost;
            bounds.WriteKeysToConfig();
        }
    }
}
