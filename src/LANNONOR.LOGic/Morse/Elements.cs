using System;

namespace LANNONOR.LOGic.Morse
{
    /// <summary>
    /// The lengths of Morse elements and gaps, in ticks of a counter running at BaseHz, from the
    /// standard timing (PARIS: a dit is 1200/WPM ms, a dah three dits; one dit between elements,
    /// three between characters, seven between words). MakeElements computes them from the
    /// settings.
    /// Weight (percent of a dit) lengthens every dit and dah and shortens the gap after it by as
    /// much, so the speed is kept. Farnsworth (percent) sends the characters at FarnsworthWPM,
    /// WPM * (1 + Farnsworth / 100), and stretches the gaps between characters and words so the
    /// text still goes at WPM.
    /// InterWordLength is what a space adds to the character gap that the next character waits
    /// first, so the two make the word gap.
    /// </summary>
    public class Elements
    {
        public double WPM = 15;
        public double Weight = 0;
        public double Farnsworth = 0;
        public long BaseHz = 1000;

        public long DitLength;
        public long DahLength;
        public long InterElemLength;
        public long InterCharLength;
        public long InterWordLength;
        public long HalfDitLength;

        public double FarnsworthWPM
        {
            get { return WPM * (1 + Farnsworth / 100); }
            set { Farnsworth = (value / WPM - 1) * 100; }
        }

        public void MakeElements()
        {
            double dit = 1.2 / FarnsworthWPM;
            // PARIS is 50 dits: 31 in its characters, 19 in the gaps between characters and words.
            double space = (60 / WPM - 31 * dit) / 19;
            double weight = dit * Weight / 100;

            DitLength = Ticks(dit + weight);
            DahLength = Ticks(3 * dit + weight);
            InterElemLength = Ticks(dit - weight);
            InterCharLength = Ticks(3 * space - weight);
            InterWordLength = Ticks(4 * space);
            HalfDitLength = Ticks(dit / 2);
        }

        private long Ticks(double seconds)
        {
            return (long)Math.Round(seconds * BaseHz);
        }
    }
}
