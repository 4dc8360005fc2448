/*
 * Entity row for the Memberships set: a call sign paired with a field name and value, as plain
 * properties.
 */
namespace LOGicModel
{
    
    public class Membership
    {
        public string Call { get; set; }
        public string Field_Name { get; set; }
        public string Value { get; set; }
        public string Name { get; set; }
        public string Comment { get; set; }
        public bool Deleted { get; set; }
        public string Field_Type { get; set; }
    }
}
