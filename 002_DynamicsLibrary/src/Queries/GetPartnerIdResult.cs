/*
 * Envelope for the partner link query; rows deserialize into Partner.
 */
using System.Collections.Generic;
using DynamicsLibrary.Models;

namespace DynamicsLibrary.Queries
{
    internal class GetPartnerIdResult
    {
        public List<Partner> Value { get; set; }
    }
}
