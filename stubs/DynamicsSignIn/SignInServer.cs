// Stand-in for the cloud sign-in service's OAuth2 token endpoint ({tenant}/oauth2/token) that
// DynamicsLibrary's GetToken posts to (point it here with the DynamicsTokenUrl appSetting).
// Password grant only: checks username and password against the "users" of the data file and answers an
// access token, signed with this stand-in's key, for the posted resource; DynamicsWebApi accepts only such tokens.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Script.Serialization;

namespace DynamicsSignIn
{
    public static class SignInServer
    {
        private static readonly byte[] Key = Encoding.UTF8.GetBytes("DynamicsSignIn stand-in key");

        public static void Main(string[] args)
        {
            Start(int.Parse(args[0]), args[1]);
            Console.WriteLine($"Sign-in stand-in: http://127.0.0.1:{args[0]}/<tenant>/oauth2/token");
            Thread.Sleep(Timeout.Infinite);
        }

        public static HttpListener Start(int port, string dataFile)
        {
            var data = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(File.ReadAllText(dataFile));
            var users = ((object[])data["users"]).Cast<Dictionary<string, object>>().ToList();
            return Serve(port, request => Answer(request, users));
        }

        private static (int, object) Answer(HttpListenerRequest request, List<Dictionary<string, object>> users)
        {
            if (request.HttpMethod != "POST" || !request.Url.AbsolutePath.EndsWith("/oauth2/token"))
                return (404, Error("invalid_request", "No token endpoint at " + request.Url.AbsolutePath));
            string body;
            using (var reader = new StreamReader(request.InputStream, request.ContentEncoding)) body = reader.ReadToEnd();
            var form = HttpUtility.ParseQueryString(body);
            if (form["grant_type"] != "password")
                return (400, Error("unsupported_grant_type", "The grant type '" + form["grant_type"] + "' is not supported."));
            if (string.IsNullOrEmpty(form["resource"]))
                return (400, Error("invalid_request", "The request body must contain the parameter 'resource'."));
            if (!users.Any(u => string.Equals((string)u["username"], form["username"], StringComparison.OrdinalIgnoreCase) && (string)u["password"] == form["password"]))
                return (400, Error("invalid_grant", "Error validating credentials due to invalid username or password."));
            return (200, new Dictionary<string, object>
            {
                ["token_type"] = "Bearer",
                ["expires_in"] = "3599",
                ["resource"] = form["resource"],
                ["access_token"] = Token(form["username"], form["resource"])
            });
        }

        private static Dictionary<string, object> Error(string error, string description)
        {
            return new Dictionary<string, object> { ["error"] = error, ["error_description"] = description };
        }

        private static string Token(string username, string resource)
        {
            return Sign(Convert.ToBase64String(Encoding.UTF8.GetBytes(username.ToLowerInvariant())), resource);
        }

        private static string Sign(string user, string resource)
        {
            using (var hmac = new HMACSHA256(Key))
                return user + "." + Convert.ToBase64String(hmac.ComputeHash(Encoding.UTF8.GetBytes(user + "|" + resource)));
        }

        // True when the token was issued here for this resource.
        public static bool IsIssued(string token, string resource)
        {
            return token != null && token == Sign(token.Split('.')[0], resource);
        }

        // Answers each request on 127.0.0.1:port with the JSON of what answer returns, until the listener is stopped.
        public static HttpListener Serve(int port, Func<HttpListenerRequest, (int, object)> answer)
        {
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            new Thread(() =>
            {
                while (true)
                {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); }
                    catch (Exception) { return; }
                    (int status, object body) reply;
                    try { reply = answer(context.Request); }
                    catch (Exception e) { reply = (500, Error("server_error", e.Message)); }
                    var bytes = Encoding.UTF8.GetBytes(new JavaScriptSerializer().Serialize(reply.body));
                    context.Response.StatusCode = reply.status;
                    context.Response.ContentType = "application/json; charset=utf-8";
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                }
            }) { IsBackground = true }.Start();
            return listener;
        }
    }
}
