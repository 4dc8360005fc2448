using System;

namespace LANNONOR.Spots
{
    /// <summary>
    /// One DX spot: who spotted whom, on what frequency, when, with the spotter's comment.
    /// </summary>
    public class Spot
    {
        public int ID { get; set; }
        public string Call { get; set; }
        public double Freq { get; set; }
        public string Spot_by { get; set; }
        public DateTime Spot_datet { get; set; }
        public string Comment { get; set; }
    }
}
