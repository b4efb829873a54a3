/*
 * Envelope for the opportunity search; each Opportunity carries only the customer id that
 * GetContacts matches contacts against.
 */
using System.Collections.Generic;

namespace DynamicsLibrary.Queries
{
    internal class GetOpportunitiesResult
    {
        public List<Opportunity> Value { get; set; }
    }

    public class Opportunity
    {
        public string _customerid_value { get; set; }
    }
}
