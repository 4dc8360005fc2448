/*
 * Entity row for the Modes set, with a ModeComparable view over Actualmode.
 */
using LOGicModel.HamObjects;

namespace LOGicModel
{
    public class Mode
    {
        public string Actualmode { get; set; }

        /// <summary>
        /// Not stored separately. Reading wraps Actualmode, upper-cased in the wrapper only, and
        /// writing stores the wrapped string back.
        /// </summary>
        public ModeComparable ModeComparable 
        { 
            get { return new ModeComparable(Actualmode); }
            set { this.Actualmode = value; }
        }
        public string Awardmode { get; set; }
        public string Def_Rst { get; set; }
        public string Adifmode { get; set; }
        public string Spotmode { get; set; }
        public bool Spot { get; set; }
        public bool Disabled { get; set; }
        public string Rigmode { get; set; }
    }
}
