/*
 * Envelope for the single-contact opportunity lookup; each row carries only tpo_uniqueid.
 */
using System.Collections.Generic;

namespace DynamicsLibrary.Queries
{
    internal class GetOpportunityIdResult
    {
        public List<GetOpportunityIdResultItem> Value { get; set; }
    }

    internal class GetOpportunityIdResultItem
    {
        public string tpo_uniqueid { get; set; }
    }
}
