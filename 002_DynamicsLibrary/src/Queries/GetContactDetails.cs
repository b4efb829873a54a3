/*
 * Fetches full contact records with no $select, so all columns come back. For each returned
 * contact it then runs a second query to load that contact's children. It returns the wrapped
 * list, and callers take its first item.
 */
using System.Linq;
using System.Web.Script.Serialization;
using DynamicsLibrary.Utils;
using RestSharp;

namespace DynamicsLibrary.Queries
{
    internal static class GetContactDetails
    {
        public static GetContactDetailsResult Execute(Models.Token token, string filter = "", string orderBy = "")
        {
            var select = string.Empty;
            var client = new GetClient(token.Resource).Execute("contacts", select, filter, orderBy);
            var request = GetRequest.Execute(token);
            var response = client.Execute(request);
            var content = response.Content;
            var jss = new JavaScriptSerializer();
            var result = jss.Deserialize<GetContactDetailsResult>(content);
            // Adds one children request per returned contact, so an unfiltered call fetches
            // children for every contact.
            result.Value.ForEach(x => AddChildren(token, x));
            return result;
        }

        private static void AddChildren(Models.Token token, Models.ContactDetails contact)
        {
            // Matches children where this contact is either parent. Sorting by birthdate ascending
            // puts the oldest child first.
            var filter = $"_tpo_parent1id_value eq {contact.Contactid} or _tpo_parent2id_value eq {contact.Contactid}";
            var orderBy = "tpo_birthdate";
            var children = GetChildren.Execute(token, string.Empty, filter, orderBy);
            contact.Children = children.ToList();
        }
    }
}
