/*
 * Two overloads query the opportunities set. The first passes select, filter, order and expand
 * straight through and returns the envelope of customer ids. The second looks up opportunities
 * where one contact is customer and returns only the first tpo_uniqueid.
 */
using System.Linq;
using System.Web.Script.Serialization;
using DynamicsLibrary.Utils;
using RestSharp;

namespace DynamicsLibrary.Queries
{
    internal static class GetOpportunities
    {
        public static GetOpportunitiesResult Execute(Models.Token token, string select = "", string filter = "", string orderBy = "", string expand = "")
        {
            var client = new GetClient(token.Resource).Execute("opportunities", select, filter, orderBy, expand);
            var request = GetRequest.Execute(token);
            var response = client.Execute(request);
            var content = response.Content;
            var serializer = new JavaScriptSerializer();
            return serializer.Deserialize<GetOpportunitiesResult>(content);
        }

        /// <summary>
        /// Returns null when the contact has no opportunity. When there are several, the server
        /// decides which comes first, since no order is sent.
        /// </summary>
        public static string Execute(Models.Token token, string contactid)
        {
            var select = "tpo_uniqueid";
            // The contact id is written unquoted, the OData form for a guid value.
            var filter = "_customerid_value eq " + contactid;
            var client = new GetClient(token.Resource).Execute("opportunities", select, filter);
            var request = GetRequest.Execute(token);
            var response = client.Execute(request);
            var content = response.Content;
            var serializer = new JavaScriptSerializer();
            var result = serializer.Deserialize<GetOpportunityIdResult>(content);
            return result.Value.FirstOrDefault()?.tpo_uniqueid;
        }
    }
}
