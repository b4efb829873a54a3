/*
 * Runs one GET on the tpo_childrens set with optional select, filter and order, then deserializes
 * the JSON body into Child objects. GetContactDetails uses it to fill each contact's Children.
 */
using System.Collections.Generic;
using System.Web.Script.Serialization;
using DynamicsLibrary.Models;
using DynamicsLibrary.Utils;
using RestSharp;

namespace DynamicsLibrary.Queries
{
    internal static class GetChildren
    {
        public static IEnumerable<Child> Execute(Token token, string select = "", string filter = "", string orderBy = "")
        {
            var client = new GetClient(token.Resource).Execute("tpo_childrens", select, filter, orderBy);
            var request = GetRequest.Execute(token);
            // The body is deserialized as it arrives; if it carries no row list, Value and so the
            // return value are null.
            var response = client.Execute(request);
            var content = response.Content;
            var jss = new JavaScriptSerializer();
            var result = jss.Deserialize<GetChildrenResult>(content);
            return result.Value;
        }
    }
}
