/*
 * COM interface with a fixed Guid that Dynamics implements; COM clients call these three members,
 * and the empty-string defaults let callers leave out any search field.
 */
using System.Runtime.InteropServices;
using DynamicsLibrary.Models;

namespace DynamicsLibrary.Interfaces
{
    [Guid("33EB7B94-A14F-4A74-A6B0-1E22B7897892")]
    public interface IDynamics
    {
        bool Authenticate(string resource, string username, string password, ref string melding);
        string GetContacts(string achternaam = "", string voorletters = "", string voornaam = "", string geboortedatum = "", string postcode = "");
        string GetContactDetails(string contactId);
    }
}
