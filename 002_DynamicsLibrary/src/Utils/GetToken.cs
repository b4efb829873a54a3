/*
 * Gets an OAuth token with the password grant. It builds a form body from fixed client settings
 * plus the caller's resource, user name and password, then posts it to a token URL. The JSON reply
 * is deserialized into Token. The URL comes from the DynamicsTokenUrl app setting when present,
 * and otherwise from a tenant-based default. On failure it throws with the transport error or the
 * response body, and Authenticate turns that into its melding text.
 */
using System.Collections.Specialized;
using System.Configuration;
using System.Web;
using DynamicsLibrary.Models;
using RestSharp;

namespace DynamicsLibrary.Utils
{
    internal static class GetToken
    {
        public static Token Execute(string resource, string username, string password)
        {
            const string client_id = "YOUR_CLIENT_ID";
            const string grant_type = "password";
            const string tenant = "YOUR_TENANT_ID";
            const string client_secret = "YOUR_CLIENT_SECRET";

            NameValueCollection query = GetOAuthQuery(resource, username, password, client_id, grant_type, client_secret);

            // The default URL is used only when the app setting is absent; an empty setting is
            // used as it stands.
            var client = new RestClient(ConfigurationManager.AppSettings["DynamicsTokenUrl"] ?? $"https://login.microsoftonline.com/{tenant}/oauth2/token");

            var request = GetOAuthRequest(query);

            var response = client.Execute(request);
            // IsSuccessful needs both a completed transfer and a 2xx status. An error reply from
            // the server has no ErrorMessage, so its body becomes the exception message.
            if (!response.IsSuccessful) throw new System.Exception(response.ErrorMessage ?? response.Content);

            var jss = new System.Web.Script.Serialization.JavaScriptSerializer();
            // The resource in the reply becomes the base URL that GetClient uses for every later
            // query.
            return jss.Deserialize<Token>(response.Content);
        }

        private static NameValueCollection GetOAuthQuery(string resource, string username, string password, string client_id, string grant_type, string client_secret)
        {
            var query = HttpUtility.ParseQueryString(string.Empty);

            query["client_id"] = client_id;
            query["resource"] = resource;
            query["username"] = username;
            query["password"] = password;
            query["grant_type"] = grant_type;
            query["client_secret"] = client_secret;
            return query;
        }

        private static RestRequest GetOAuthRequest(NameValueCollection query)
        {
            // The collection's ToString gives a URL-encoded form body of key=value pairs joined by
            // &.
            var body = query.ToString();

            var request = new RestRequest(Method.POST);
            request.AddHeader("content-type", "application/x-www-form-urlencoded");
            request.AddHeader("cache-control", "no-cache");
            // Added as a RequestBody parameter with the form content type, so the already-encoded
            // string is sent as the body.
            request.AddParameter("application/x-www-form-urlencoded", body, ParameterType.RequestBody);
            return request;
        }
    }
}
