/*
 * Runs one GET on the contacts set with the given select, filter and order, and returns the
 * deserialized envelope without further processing.
 */
using System.Web.Script.Serialization;
using DynamicsLibrary.Models;
using DynamicsLibrary.Utils;
using RestSharp;

namespace DynamicsLibrary.Queries
{
    internal static class GetContacts
    {
        public static GetContactsResult Execute(Token token, string select = "", string filter = "", string orderBy = "")
        {
            var client = new GetClient(token.Resource).Execute("contacts", select, filter, orderBy);
            var request = GetRequest.Execute(token);
            var response = client.Execute(request);
            // Callers read .Value directly; a body without a row list leaves it null.
            var content = response.Content;
            var jss = new JavaScriptSerializer();
            return jss.Deserialize<GetContactsResult>(content);
        }
    }
}
