/*
 * Builds the GET request that every query uses: JSON and OData 4.0 headers, no caching, and the
 * token's access token in a Bearer Authorization header.
 */
using System.Net;
using DynamicsLibrary.Models;
using RestSharp;

namespace DynamicsLibrary.Utils
{
    internal static class GetRequest
    {
        public static RestRequest Execute(Token token)
        {
            // Sets TLS 1.2 process-wide each time a request is built, which affects every later
            // ServicePointManager connection in the process.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
            var request = new RestRequest(Method.GET);
            request.AddHeader("cache-control", "no-cache");
            request.AddHeader("content-type", "application/json");
            request.AddHeader("OData-Version", "4.0");
            request.AddHeader("Authorization", "Bearer " + token.Access_token);
            return request;
        }
    }
}
