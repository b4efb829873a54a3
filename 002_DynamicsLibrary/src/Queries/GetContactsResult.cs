/*
 * Envelope for the contact search; rows deserialize into the slim Contact type.
 */
using System.Collections.Generic;
using DynamicsLibrary.Models;

namespace DynamicsLibrary.Queries
{
    internal class GetContactsResult
    {
        public List<Contact> Value { get; set; }
    }
}
