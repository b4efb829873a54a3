/*
 * Matches the OData JSON envelope; the returned rows land in Value.
 */
using System.Collections.Generic;
using DynamicsLibrary.Models;

namespace DynamicsLibrary.Queries
{
    internal class GetChildrenResult
    {
        public List<Child> Value { get; set; }
    }
}
