/*
 * The two contact ids stored on a partner link record; either side may be the contact being looked
 * up.
 */
namespace DynamicsLibrary.Models
{
    public class Partner
    {
        public string _tpo_partner1id_value { get; set; }
        public string _tpo_partner2id_value { get; set; }
    }
}
