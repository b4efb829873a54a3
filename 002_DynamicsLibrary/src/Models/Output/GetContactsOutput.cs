/*
 * Root of the XML returned by GetContacts: one entry per kept contact, each pairing the contact
 * with its partner or with null.
 */
using System.Collections.Generic;

namespace DynamicsLibrary.Models.Output
{
    public class GetContactsOutput
    {
        public List<ContactOutput> Contacts { get; set; } = new List<ContactOutput>();
    }

    public class ContactOutput
    {
        public Contact Contact { get; set; }
        public Contact Partner { get; set; }
    }
}
