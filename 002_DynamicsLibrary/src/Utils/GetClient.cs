/*
 * Builds a RestSharp client whose base URL is the whole query URL: the token resource, a fixed Web
 * API path, the entity set name and an OData query string. The query methods pair it with the
 * request from GetRequest.
 */
using System;
using System.Web;
using RestSharp;

namespace DynamicsLibrary.Utils
{
    internal class GetClient
    {
        private readonly string _serviceRoot;
        public GetClient(string resource)
        {
            // The path is appended straight to resource, so resource must end with a slash for the
            // URL to be well formed.
            _serviceRoot = resource + "api/data/v8.2/";
        }

        public RestClient Execute(string table, string select = "", string filter = "", string orderBy = "", string expand = "")
        {
            var queryString = GetQueryString(select, filter, orderBy, expand);
            var url = _serviceRoot + table + "/" + queryString;
            return new RestClient(url);
        }

        /// <summary>
        /// Leaves out empty arguments. The collection's ToString joins the rest with &amp; and
        /// URL-encodes their values.
        /// </summary>
        private static string GetQueryString(string select = "", string filter = "", string orderBy = "", string expand = "")
        {
            var query = HttpUtility.ParseQueryString(String.Empty);

            if (select != "") query["$select"] = select;
            if (filter != "") query["$filter"] = filter;
            if (expand != "") query["$expand"] = expand;
            if (orderBy != "") query["$orderby"] = orderBy;

            // With no parameters the URL ends in the set name followed by a slash.
            return query.Keys.Count > 0
                ? "?" + query
                : "";
        }
    }
}
