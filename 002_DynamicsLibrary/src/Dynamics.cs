/*
 * COM-visible entry point that signs in once and then answers contact searches and detail lookups
 * as XML strings. Authenticate stores a bearer token in _token, and every later query reads it, so
 * Authenticate must succeed before either lookup method is called. GetContacts turns the search
 * fields into an OData filter and fetches the matching contacts. It keeps only those that are
 * customer on an opportunity with statecode 0, then resolves each contact's partner and serializes
 * the list. GetContactDetails runs the same partner resolution for one contact and also adds that
 * contact's opportunity tpo_uniqueid.
 */
using System;
using System.Linq;
using DynamicsLibrary.Interfaces;
using DynamicsLibrary.Models;
using DynamicsLibrary.Models.Output;
using DynamicsLibrary.Queries;
using DynamicsLibrary.Utils;

using System.Runtime.InteropServices;

namespace DynamicsLibrary
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    public class Dynamics : IDynamics
    {
        /// <summary>
        /// Written only by Authenticate and read by every query; each query reads its Resource and
        /// Access_token, so it must already be set.
        /// </summary>
        private Token _token;
        /// <summary>
        /// Passed as $orderby to the main contact search, so results sort by lastname first and
        /// then by tpo_initials.
        /// </summary>
        private const string OrderBy = "lastname,tpo_initials";

        /// <summary>
        /// On any failure, including a non-success token reply, it returns false and puts the
        /// exception message in melding. On success melding is left as it was and any earlier token
        /// is replaced.
        /// </summary>
        public bool Authenticate(string resource, string username, string password, ref string melding)
        {
            try
            {
                _token = GetToken.Execute(resource, username, password);
                return true;
            }
            catch (Exception e)
            {
                melding = e.Message;
                return false;
            }
        }

        public string GetContacts(string achternaam = "", string voorletters = "", string voornaam = "", string geboortedatum = "", string postcode = "")
        {
            // A blank geboortedatum becomes DateTime.MinValue, which GetFilter reads as "no date
            // condition". Any other text goes through DateTime.Parse under the current culture,
            // which throws on text it cannot read.
            var filter = GetFilter.Execute(achternaam, voorletters, voornaam, string.IsNullOrWhiteSpace(geboortedatum) ? DateTime.MinValue : DateTime.Parse(geboortedatum), postcode);

            // The two partner lookup fields must be selected here; without them the partner
            // branches below never run. Contact hides them from the XML output.
            var select = "contactid,lastname,middlename,tpo_initials,birthdate,_tpo_partnerid_value,_tpo_partnerlinkid_value";
            var contacts = Queries.GetContacts.Execute(_token, select, filter, OrderBy).Value;

            // One request that returns the customer id of every open opportunity, not filtered by
            // the contacts found above.
            var opportunitiesResult = GetOpportunities.Execute(_token, "_customerid_value", "statecode eq 0", "", "");
            // A customer id can repeat when a contact has several opportunities; Contains needs
            // only one match.
            var contactIds = opportunitiesResult.Value.Select(x => x._customerid_value);

            // zorg dat alleen contacten met disposities worden geretourneerd   
            contacts = contacts.Where(x => contactIds.Contains(x.Contactid)).ToList();

            var output = new GetContactsOutput();
            foreach (var contact in contacts)
            {
                var item = new ContactOutput { Contact = contact };
                // A direct partner id takes precedence; the link record is read only when no
                // direct partner id is set.
                if (contact._tpo_partnerid_value != null)
                {
                    var filterPartner = GetFilter.Execute(contact._tpo_partnerid_value);
                    var resultPartner = Queries.GetContacts.Execute(_token, select, filterPartner);
                    // Partner stays null when the lookup returns no row.
                    item.Partner = resultPartner.Value.FirstOrDefault();
                }
                else if (contact._tpo_partnerlinkid_value != null)
                {
                    // Each contact with a partner costs one or two extra requests on top of the
                    // two searches above.
                    var resultPartnerLink = GetPartnerId.Execute(_token, $"tpo_koppelingstabelpartnersid eq {contact._tpo_partnerlinkid_value}");
                    var partnerLink = resultPartnerLink.Value.FirstOrDefault();
                    if (partnerLink != null)
                    {
                        // The link record holds both sides of a pair, and the partner is whichever
                        // side is not this contact. Example: partner1 = A, partner2 = B; for
                        // contact A the filter targets B, and for contact B it targets A.
                        var filterPartner = GetFilter.Execute(partnerLink._tpo_partner1id_value == contact.Contactid ? partnerLink._tpo_partner2id_value : partnerLink._tpo_partner1id_value);
                        var resultPartner = Queries.GetContacts.Execute(_token, select, filterPartner);
                        item.Partner = resultPartner.Value.FirstOrDefault();
                    }
                }
                output.Contacts.Add(item);
            }
            return Serialization.SerializeToXml(output);
        }

        /// <summary>
        /// When no contact matches, an output with null Contact, Partner and tpo_uniqueid is still
        /// serialized and returned.
        /// </summary>
        public string GetContactDetails(string contactId)
        {
            // A blank contactId gives an empty filter, so the query is unfiltered and the first
            // contact returned is used.
            var filter = GetFilter.Execute(contactId);
            var contactResult = Queries.GetContactDetails.Execute(_token, filter);
            var output = new GetContactDetailsOutput();
            var contact = contactResult.Value.FirstOrDefault();
            if (contact != null)
            {
                output.Contact = contact;
                // Holds the uniqueid of the first opportunity where this contact is customer,
                // whatever its statecode, or null when there is none.
                output.tpo_uniqueid = GetOpportunities.Execute(_token, contactId);
                if (contact._tpo_partnerid_value != null)
                {
                    var filterPartner = GetFilter.Execute(contact._tpo_partnerid_value);
                    // The partner is loaded as full ContactDetails, so its own Children are
                    // fetched too.
                    var result = Queries.GetContactDetails.Execute(_token, filterPartner);
                    output.Partner = result.Value.FirstOrDefault();
                }
                else if (contact._tpo_partnerlinkid_value != null)
                {
                    var resultPartnerLink = GetPartnerId.Execute(_token, $"tpo_koppelingstabelpartnersid eq {contact._tpo_partnerlinkid_value}");
                    var partnerLink = resultPartnerLink.Value.FirstOrDefault();
                    if (partnerLink != null)
                    {
                        var filterPartner = GetFilter.Execute(partnerLink._tpo_partner1id_value == contact.Contactid ? partnerLink._tpo_partner2id_value : partnerLink._tpo_partner1id_value);
                        var result = Queries.GetContactDetails.Execute(_token, filterPartner);
                        output.Partner = result.Value.FirstOrDefault();
                    }
                }
            }
            return Serialization.SerializeToXml(output);
        }
    }
}
