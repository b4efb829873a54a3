/*
 * Envelope for the full contact query; rows deserialize into ContactDetails.
 */
using System.Collections.Generic;
using DynamicsLibrary.Models;

namespace DynamicsLibrary.Queries
{
    internal class GetContactDetailsResult
    {
        public List<ContactDetails> Value { get; set; }
    }
}
