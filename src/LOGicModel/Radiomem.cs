using System;
using System.Linq;

namespace LOGicModel
{
    //From the program's documentation:
    //
    // Each memory channel in LOGic contains these elements: 
    //          Memory Channel | Category | Frequency * | Mode * | Filter | Flags | Comment 
    // NOTE: * indicates parameters sent to the transceiver when the memory is activated.
    public class Radiomem
    {
        // Memory Channel (1,2,3...99,101...200,301...308)
        // A maximum of 200 channels are maintained.
        // On open, previous open-channel settings are restored. If no other settings exist for an open channel,
        // Frequency and Mode are retrieved from the transceiver.
        
        public string Category { get; set; }
        /// <summary>
        /// Decimal here, while Bands.GetBand takes a double, so a band lookup needs a conversion.
        /// </summary>
        public decimal Freq { get; set; } // Here and will send to radio
        public string Mode { get; set; } // Here and will send to radio
        public decimal Filter { get; set; }
        public string Comment { get; set; }
        public bool Scan { get; set; }
        public int Channel { get; set; }
    }
}
