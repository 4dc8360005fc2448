using System.Windows.Forms;
using ComPortControls;
using LANNONOR.ComPort;
using vbAccelerator.Components.Controls;
using Xunit;

namespace LOGic.Tests
{
    [Collection("WinForms")]
    public class ComPortControlsTests
    {
        /// <summary>A port listed with an error (as PortInfo lists one that fails to open) is not
        /// kept: picked or restored, the choice goes back to "(none)" and the tip says why.</summary>
        [Fact]
        public void PromptPortRevertsAFaultyChoiceAndShowsWhy()
        {
            using (var f = new Form())
            {
                var port = new PromptPort { AssignErrorToolTip = true };
                f.Controls.Add(port);
                f.Show();
                var row = new IconComboItem { Text = "COM63" };
                row.SubItems.Add(new IconComboSubItem { Text = "Access denied" });
                port.Items.Add(row);
                int changes = 0;
                port.SelectionChanged += (s, e) => changes++;

                port.SelectedIndex = port.Items.Count - 1;
                Assert.Equal(0, port.SelectedIndex);
                Assert.Equal("", port.PortName);
                Assert.Equal("COM63 is not available.\n\nAccess denied", port.ErrorMsg);
                Assert.Equal(port.ErrorMsg, port.ToolTip.TipText);
                Assert.Equal(2, changes);   // row 0 (the revert re-enters the handler), then the pick

                port.PortName = "COM63";
                Assert.Equal(0, port.SelectedIndex);
                Assert.StartsWith("Previous choice COM63 was deselected because it is now in an error state.", port.ErrorMsg);
                Assert.Equal(port.ErrorMsg, port.ToolTip.TipText);
            }
        }

        [Fact]
        public void PromptLinePicksOneLine()
        {
            var line = new PromptLine();
            int changes = 0;
            line.SelectionChanged += (s, e) => changes++;
            line.Value = SerialLines.DTR;
            line.Value = SerialLines.RTS;
            Assert.Equal(SerialLines.RTS, line.Value);
            line.Value = SerialLines.none;
            Assert.Equal(SerialLines.none, line.Value);
            Assert.Equal(4, changes);
        }
    }
}
