/*
 * Tests two custom controls: a numeric box that tracks edits made since it was last entered, and a
 * spinner whose ValueChanged passes the sender and the new value.
 */
using System;
using System.Collections.Generic;
using LANNONORWindowsControls;
using Xunit;

namespace LOGic.Tests
{
    public class WindowsControlsTests
    {
        /// <summary>
        /// Exposes the protected OnEnter so the test can simulate focus arriving.
        /// </summary>
        class Probe : LANNONORNumericUpDown
        {
            public void Enter() { OnEnter(EventArgs.Empty); }
        }

        [Fact]
        public void NumericUpDownChangedOnlyByUserEditSinceEnter()
        {
            var n = new Probe { Maximum = 10 };
            // A value set from code leaves Changed false; UpButton counts as an edit, and entering
            // resets the flag.
            n.Value = 5;
            Assert.False(n.Changed);
            n.UpButton();
            Assert.True(n.Changed);
            Assert.Equal(6, n.Value);
            n.Enter();
            Assert.False(n.Changed);
        }

        [Fact]
        public void TrackBarSpinnerRaisesValueChangedOncePerChangeIncludingRangeClamp()
        {
            var s = new TrackBarSpinner { Maximum = 90, Minimum = -50 };
            var seen = new List<decimal>();
            s.ValueChanged += (sender, value) => { Assert.Same(s, sender); seen.Add(value); };
            s.Value = 30;
            // Setting the same value again raises nothing. Raising Minimum to 40 clamps the value
            // to 40 and raises once with the new value.
            s.Value = 30;
            s.Minimum = 40;
            Assert.Equal(new decimal[] { 30, 40 }, seen);
        }
    }
}
