/*
 * Entity row for the Pfxndxes set, holding a prefix with a pattern, length, priority and date
 * range as plain properties.
 */
using System;

namespace LOGicModel
{
    public class Pfxndx
    {
        public string Pfx { get; set; }
        public decimal Rec_No { get; set; }
        public DateTime Beg_Date { get; set; }
        public DateTime End_Date { get; set; }
        public string Pattern { get; set; }
        public int Length { get; set; }
        public int Priority { get; set; }
        public string Pfx1stltr { get; set; }
    }
}
