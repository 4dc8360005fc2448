/*
 * Keeps a decimal value in a NumericUpDown and mirrors it on an integer TrackBar, whose range is
 * the spinner's bounds rounded inward. The spinner is the one store of the value. The constructor,
 * the range setters and LabelPercent go through RangeChanged to reset the track range and the end
 * labels. A user scroll writes into the spinner, and the spinner's change handler moves the track
 * bar and raises ValueChanged.
 */
using System;
using System.Windows.Forms;

namespace LANNONORWindowsControls
{
    /// <summary>
    /// A track bar with a spinner beside it, both showing one decimal Value between Minimum and
    /// Maximum, and the range's ends labelled under the track bar (with "%" when LabelPercent).
    /// ValueChanged is raised whenever Value changes, by the user or by code.
    /// </summary>
    public class TrackBarSpinner : UserControl
    {
        public delegate void ValueChangedEventHandler(TrackBarSpinner sender, decimal value);
        public event ValueChangedEventHandler ValueChanged;

        private readonly TrackBar trackBar = new TrackBar();
        private readonly NumericUpDown spinner = new NumericUpDown();
        private readonly Label lblMinimum = new Label();
        private readonly Label lblMaximum = new Label();
        private bool labelPercent;

        public TrackBarSpinner()
        {
            spinner.Dock = DockStyle.Right;
            spinner.Width = 60;
            lblMinimum.Dock = DockStyle.Left;
            lblMaximum.Dock = DockStyle.Right;
            lblMinimum.AutoSize = lblMaximum.AutoSize = true;
            var labels = new Panel { Dock = DockStyle.Bottom, Height = 14 };
            labels.Controls.Add(lblMaximum);
            labels.Controls.Add(lblMinimum);
            // Each Fill control is added before the edge-docked control beside it, because docking
            // lays out the last-added control first; in the other order the fill would take the
            // space the labels and spinner need.
            trackBar.AutoSize = false;
            trackBar.Dock = DockStyle.Fill;
            trackBar.TickStyle = TickStyle.BottomRight;
            var left = new Panel { Dock = DockStyle.Fill };
            left.Controls.Add(trackBar);
            left.Controls.Add(labels);
            Controls.Add(left);
            Controls.Add(spinner);

            spinner.ValueChanged += spinner_ValueChanged;
            trackBar.Scroll += trackBar_Scroll;
            RangeChanged();
        }

        public decimal Value
        {
            get { return spinner.Value; }
            set { spinner.Value = value; }
        }

        public decimal Minimum
        {
            get { return spinner.Minimum; }
            set { spinner.Minimum = value; RangeChanged(); }
        }

        public decimal Maximum
        {
            get { return spinner.Maximum; }
            set { spinner.Maximum = value; RangeChanged(); }
        }

        public decimal Increment
        {
            get { return spinner.Increment; }
            set
            {
                spinner.Increment = value;
                // The track bar steps only in whole units, so the step is at least 1; an Increment
                // of 0.25 rounds to 0 and becomes 1.
                trackBar.SmallChange = Math.Max(1, (int)Math.Round(value));
            }
        }

        public int TickFrequency
        {
            get { return trackBar.TickFrequency; }
            set
            {
                trackBar.TickFrequency = value;
                trackBar.LargeChange = Math.Max(1, value);
            }
        }

        /// <summary>Labels the range's ends as percentages.</summary>
        public bool LabelPercent
        {
            get { return labelPercent; }
            set { labelPercent = value; RangeChanged(); }
        }

        private void RangeChanged()
        {
            // Rounding the ends inward keeps every track position inside the spinner's range, so
            // trackBar_Scroll can assign it safely; a range of 0.5..9.7 gives 1..9.
            trackBar.SetRange((int)Math.Ceiling(spinner.Minimum), (int)Math.Floor(spinner.Maximum));
            string suffix = labelPercent ? "%" : "";
            lblMinimum.Text = spinner.Minimum.ToString("0.##") + suffix;
            lblMaximum.Text = spinner.Maximum.ToString("0.##") + suffix;
            ShowOnTrackBar();
        }

        private void ShowOnTrackBar()
        {
            // The clamp stops an out-of-range assignment from throwing; with range 1..9, a value
            // of 0.5 rounds to 0 (decimal rounding goes to even) and is shown at 1.
            trackBar.Value = Math.Min(trackBar.Maximum, Math.Max(trackBar.Minimum, (int)Math.Round(spinner.Value)));
        }

        private void spinner_ValueChanged(object sender, EventArgs e)
        {
            ShowOnTrackBar();
            ValueChanged?.Invoke(this, spinner.Value);
        }

        private void trackBar_Scroll(object sender, EventArgs e)
        {
            // Setting trackBar.Value does not raise Scroll, so this assignment and ShowOnTrackBar
            // never call each other in a loop.
            spinner.Value = trackBar.Value;
        }
    }
}
