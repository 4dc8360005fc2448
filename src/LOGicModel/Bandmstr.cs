/*
 * Holds one row of the band table, which Bands loads in full through LOGicEntities.Bandmstrs and
 * searches by frequency.
 */
namespace LOGicModel
{
    public class Bandmstr
    {
        /// <summary>
        /// Lower edge of the range, inclusive. When several rows contain a frequency, Bands.GetBand
        /// picks the one with the largest Freq_L. For example, 14.070 lies in both 14.000–14.350
        /// and 14.060–14.100, and the second row wins.
        /// </summary>
        public double Freq_L { get; set; }
        /// <summary>
        /// Upper edge, also inclusive, so a frequency exactly equal to it still matches.
        /// </summary>
        public double Freq_H { get; set; }
        /// <summary>
        /// Name that Bands.GetBandName returns for the matched row.
        /// </summary>
        public string Band { get; set; }
        public string Dflt_Mode { get; set; }
        public decimal Rotor_Offs { get; set; }
        public string Dxcc { get; set; }
        public string Cqz { get; set; }
        public string Ituz { get; set; }
        public string Pfx { get; set; }
        public string Cont { get; set; }
        public string Miscpfx { get; set; }
        public string Bandcode { get; set; }
        public string Modecode { get; set; }
        public string Rttycode { get; set; }
        public string Stn_Info { get; set; }
        public string Iota { get; set; }
        public int Bandswitch { get; set; }
        public bool Spot { get; set; }
        public bool Disabled { get; set; }
        public double Freq_C { get; set; }
        public string Grid { get; set; }
        public decimal Rotor_Off2 { get; set; }
        public decimal Rotor_Off3 { get; set; }
        public decimal Rotor_Off4 { get; set; }
        public decimal Rotor_Off5 { get; set; }
        public decimal Rotor_Off6 { get; set; }
        public decimal Rotor_Off7 { get; set; }
        public decimal Rotor_Off8 { get; set; }
        public bool Rotor_Use1 { get; set; }
        public bool Rotor_Use2 { get; set; }
        public bool Rotor_Use3 { get; set; }
        public bool Rotor_Use4 { get; set; }
        public bool Rotor_Use5 { get; set; }
        public bool Rotor_Use6 { get; set; }
        public bool Rotor_Use7 { get; set; }
        public bool Rotor_Use8 { get; set; }
        public string State { get; set; }
        public string Bandswasc { get; set; }

        public string Rda { get; set; }
        public string Pota { get; set; }
    }
}
