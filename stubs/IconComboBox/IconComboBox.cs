// Stand-in for vbAccelerator's IconComboBox (vbAccelerator.Components.Controls), which is not
// served: a ComboBox whose items carry sub-items shown in columns of the drop-down. Only the
// members that 025 ComPortControls and 008's designer use.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace vbAccelerator.Components.Controls
{
    public class IconComboBoxColumn
    {
        public int ColumnWidth { get; set; } = 100;
    }

    public class IconComboSubItem
    {
        public string Text { get; set; } = "";

        public override string ToString()
        {
            return Text;
        }
    }

    public class IconComboItem
    {
        public string Text { get; set; } = "";

        public List<IconComboSubItem> SubItems { get; } = new List<IconComboSubItem>();

        public override string ToString()
        {
            return Text;
        }
    }

    /// <summary>
    /// Column 0 shows the item's Text, column n its SubItems[n-1]; the closed box shows the Text.
    /// </summary>
    public class IconComboBox : ComboBox
    {
        public IconComboBox()
        {
            DrawMode = DrawMode.OwnerDrawFixed;
            Columns.Add(new IconComboBoxColumn());
        }

        public List<IconComboBoxColumn> Columns { get; } = new List<IconComboBoxColumn>();

        public enum DrawingStyle { Standard = 0 }

        // Settings 008's designer makes. They are kept; the drawing below is the one its values
        // ask for: standard border and highlight, the whole row highlighted, no icons (no
        // ImageList, none in the text box), no indented items, no auto-completion. GridLines
        // draws a line between the columns.
        public bool AutoComplete { get; set; }
        public DrawingStyle BorderStyle { get; set; }
        public DrawingStyle HighlightStyle { get; set; }
        public bool FullRowSelect { get; set; } = true;
        public bool GridLines { get; set; }
        public ImageList ImageList { get; set; }
        public int IndentationSize { get; set; } = 16;
        public bool TextBoxIcon { get; set; }

        public new IconComboItem SelectedItem
        {
            get { return (IconComboItem)base.SelectedItem; }
        }

        public IconComboItem GetItem(int index)
        {
            return (IconComboItem)Items[index];
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0)
            {
                IconComboItem item = GetItem(e.Index);
                bool edit = (e.State & DrawItemState.ComboBoxEdit) != 0;
                int x = e.Bounds.X;
                for (int c = 0; c < Columns.Count && (c == 0 || !edit); c++)
                {
                    string text = c == 0 ? item.Text : c <= item.SubItems.Count ? item.SubItems[c - 1].Text : "";
                    TextRenderer.DrawText(e.Graphics, text, Font, new Rectangle(x, e.Bounds.Y, Columns[c].ColumnWidth, e.Bounds.Height), e.ForeColor,
                        TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                    x += Columns[c].ColumnWidth;
                    if (GridLines && !edit)
                        e.Graphics.DrawLine(SystemPens.ControlLight, x - 1, e.Bounds.Top, x - 1, e.Bounds.Bottom - 1);
                }
            }
            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }
    }
}
