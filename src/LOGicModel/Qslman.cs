/*
 * Entity row for the Qslmen set. Info_Date is required, while Valid_From and Valid_To are
 * nullable, so either end of the validity range may be absent.
 */
using System;

namespace LOGicModel
{
    public class Qslman
    {
        public string Call { get; set; }
        public string Via { get; set; }
        public string Comment { get; set; }
        public string Address { get; set; }
        public DateTime Info_Date { get; set; }
        public string Moral { get; set; }
        public string Source { get; set; }
        public DateTime? Valid_From { get; set; }
        public DateTime? Valid_To { get; set; }
        public bool Factory { get; set; }
    }
}
