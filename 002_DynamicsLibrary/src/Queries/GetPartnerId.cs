/*
 * Queries the partner link set with a caller-supplied filter and no $select, returning both
 * partner ids of each link record. Dynamics calls it with a link id to find who is on the other
 * side of a pair.
 */
using System.Web.Script.Serialization;
using DynamicsLibrary.Utils;
using RestSharp;

namespace DynamicsLibrary.Queries
{
    internal static class GetPartnerId
    {
        public static GetPartnerIdResult Execute(Models.Token token, string filter = "")
        {
            var client = new GetClient(token.Resource).Execute("tpo_koppelingstabelpartnerses", "", filter);
            var request = GetRequest.Execute(token);
            var response = client.Execute(request);
            var content = response.Content;
            var jss = new JavaScriptSerializer();
            return jss.Deserialize<GetPartnerIdResult>(content);
        }
    }
}
