/*
 * Entity row for the Lists set of LOGicEntities, a plain property bag with no logic.
 */
namespace LOGicModel
{
    /// <summary>
    /// Membership and Logfield also carry Field_Name and Field_Type, but no code here links the
    /// rows, so any pairing is left to callers.
    /// </summary>
    public class List
    {
        public string Field_Name { get; set; }
        public string Value { get; set; }
        public string Descr { get; set; }
        public string Field_Type { get; set; }
        public string Comment { get; set; }
        /// <summary>
        /// A flag only: the set still returns rows marked deleted unless a query filters them.
        /// </summary>
        public bool Deleted { get; set; }
        public bool Non_Edited { get; set; }
        public string Misc { get; set; }
        public string Progress { get; set; }
        public string Progress1 { get; set; }
        public string Progress2 { get; set; }
        public string Progress3 { get; set; }
        public string Progress4 { get; set; }
        public string Progress5 { get; set; }
        public string Progress6 { get; set; }
        public string Progress7 { get; set; }
        public bool Mult_Tag { get; set; }
        public string Mult_Prog { get; set; }
        public bool Unactivatd { get; set; }
    }
}
