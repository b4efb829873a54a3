/*
 * Root of the XML returned by GetContactDetails; any of its three members can be null.
 */
namespace DynamicsLibrary.Models.Output
{
    public class GetContactDetailsOutput
    {
        public string tpo_uniqueid { get; set; }
        public ContactDetails Contact { get; set; }
        public ContactDetails Partner { get; set; }
    }
}
