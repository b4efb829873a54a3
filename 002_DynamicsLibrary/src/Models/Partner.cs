namespace DynamicsLibrary.Models
{
    public class Partner
    {
        public string _tpo_partner1id_value { get; set; }
    }
}
