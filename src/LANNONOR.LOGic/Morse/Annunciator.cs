using System;

namespace LANNONOR.LOGic.Morse
{
    /// <summary>
    /// The Morse sound generator's settings: the element timing and the tone's pitch in hertz.
    /// </summary>
    public class Annunciator
    {
        public Elements Elements = new Elements();
        public double Frequency = 750;
    }
}
