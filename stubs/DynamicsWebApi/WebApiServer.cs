// Stand-in for the Dynamics Web API ({resource}api/data/v8.2/{set}/?…) that DynamicsLibrary reads.
// Serves the entity sets of a JSON data file (contacts, opportunities, tpo_koppelingstabelpartnerses,
// tpo_childrens, …: each an array of records) and evaluates $filter (startswith, eq, and, or, parentheses,
// Microsoft.Dynamics.CRM.On), $orderby and $select, answering {"value":[…]}. Only bearer tokens
// ("Authorization: Bearer …") that DynamicsSignIn issued for this resource are accepted.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web;
using System.Web.Script.Serialization;
using DynamicsSignIn;
using Row = System.Collections.Generic.Dictionary<string, object>;

namespace DynamicsWebApi
{
    public static class WebApiServer
    {
        private const string Api = "/api/data/v8.2/";

        public static void Main(string[] args)
        {
            Start(int.Parse(args[0]), args[1]);
            Console.WriteLine($"Web API stand-in: resource http://127.0.0.1:{args[0]}/");
            Thread.Sleep(Timeout.Infinite);
        }

        public static HttpListener Start(int port, string dataFile)
        {
            var data = (Row)new JavaScriptSerializer().DeserializeObject(File.ReadAllText(dataFile));
            data.Remove("users");
            return SignInServer.Serve(port, request => Answer(request, data));
        }

        private static (int, object) Answer(HttpListenerRequest request, Row data)
        {
            var path = request.Url.AbsolutePath;
            var at = path.IndexOf(Api, StringComparison.Ordinal);
            if (at < 0) return (404, Error("Resource not found for the segment '" + path + "'."));
            var resource = request.Url.GetLeftPart(UriPartial.Authority) + path.Substring(0, at + 1);
            var token = request.Headers["Authorization"] ?? "";
            if (!token.StartsWith("Bearer ") || !SignInServer.IsIssued(token.Substring(7), resource))
                return (401, Error("The access token is missing or was not issued for " + resource));
            var set = path.Substring(at + Api.Length).TrimEnd('/');
            if (request.HttpMethod != "GET" || !data.TryGetValue(set, out var records))
                return (404, Error("Resource not found for the segment '" + set + "'."));

            var query = HttpUtility.ParseQueryString(request.Url.Query);
            var rows = ((object[])records).Cast<Row>();
            if (query["$filter"] != null)
            {
                Func<Row, bool> test;
                try { test = new Filter(query["$filter"]).Parse(); }
                catch (FormatException e) { return (400, Error(e.Message)); }
                rows = rows.Where(test);
            }
            if (query["$orderby"] != null)
            {
                IOrderedEnumerable<Row> sorted = null;
                var comparer = Comparer<object>.Create(Compare);
                foreach (var part in query["$orderby"].Split(','))
                {
                    var words = part.Trim().Split(' ');
                    var descending = words.Length > 1 && words[1] == "desc";
                    Func<Row, object> key = row => Value(row, words[0]);
                    sorted = sorted == null
                        ? (descending ? rows.OrderByDescending(key, comparer) : rows.OrderBy(key, comparer))
                        : (descending ? sorted.ThenByDescending(key, comparer) : sorted.ThenBy(key, comparer));
                }
                rows = sorted;
            }
            if (query["$select"] != null)
            {
                var fields = query["$select"].Split(',');
                rows = rows.Select(row => fields.ToDictionary(f => f, f => Value(row, f)));
            }
            return (200, new Row { ["value"] = rows.ToList() });
        }

        private static Row Error(string message)
        {
            return new Row { ["error"] = new Row { ["code"] = "", ["message"] = message } };
        }

        private static object Value(Row row, string field)
        {
            return row.TryGetValue(field, out var value) ? value : null;
        }

        private static string Text(Row row, string field)
        {
            return Convert.ToString(Value(row, field), CultureInfo.InvariantCulture);
        }

        // Numbers by value, all else (null first) as text, ignoring case.
        private static int Compare(object a, object b)
        {
            return a == null || b == null || a is string || b is string
                ? string.Compare(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
                : Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
        }

        // $filter := and-terms joined by "or"; and-term := terms joined by "and"; term := ( … ) |
        // startswith(field,'text') | Microsoft.Dynamics.CRM.On(PropertyName='field',PropertyValue='yyyy-MM-dd') | field eq value
        private class Filter
        {
            private readonly List<string> _tokens;
            private int _at;

            public Filter(string text)
            {
                _tokens = Regex.Matches(text, @"'(?:[^']|'')*'|[(),=]|[^\s(),=']+").Cast<Match>().Select(m => m.Value).ToList();
            }

            public Func<Row, bool> Parse()
            {
                var test = Or();
                if (_at < _tokens.Count) throw new FormatException("Syntax error at '" + _tokens[_at] + "' in $filter.");
                return test;
            }

            private Func<Row, bool> Or() => Joined("or", And, (left, right) => row => left(row) || right(row));

            private Func<Row, bool> And() => Joined("and", Term, (left, right) => row => left(row) && right(row));

            private Func<Row, bool> Joined(string word, Func<Func<Row, bool>> next, Func<Func<Row, bool>, Func<Row, bool>, Func<Row, bool>> join)
            {
                var test = next();
                while (_at < _tokens.Count && _tokens[_at] == word)
                {
                    _at++;
                    test = join(test, next());
                }
                return test;
            }

            private Func<Row, bool> Term()
            {
                var word = Take();
                if (word == "(")
                {
                    var inner = Or();
                    Expect(")");
                    return inner;
                }
                if (word == "startswith")
                {
                    Expect("(");
                    var field = Take();
                    Expect(",");
                    var text = Literal();
                    Expect(")");
                    return row => Value(row, field) != null && Text(row, field).StartsWith(text, StringComparison.OrdinalIgnoreCase);
                }
                if (word == "Microsoft.Dynamics.CRM.On")
                {
                    Expect("(");
                    Expect("PropertyName");
                    Expect("=");
                    var field = Literal();
                    Expect(",");
                    Expect("PropertyValue");
                    Expect("=");
                    if (!DateTime.TryParse(Literal(), CultureInfo.InvariantCulture, DateTimeStyles.None, out var day))
                        throw new FormatException("PropertyValue is no date in $filter.");
                    Expect(")");
                    return row => DateTime.TryParse(Text(row, field), CultureInfo.InvariantCulture, DateTimeStyles.None, out var date) && date.Date == day.Date;
                }
                Expect("eq");
                var quoted = _tokens.ElementAtOrDefault(_at)?.StartsWith("'") == true;
                var value = quoted ? Literal() : Take();
                if (!quoted && value == "null") return row => Value(row, word) == null;
                return row => string.Equals(Text(row, word), value, StringComparison.OrdinalIgnoreCase);
            }

            private string Take()
            {
                if (_at >= _tokens.Count) throw new FormatException("Unexpected end of $filter.");
                return _tokens[_at++];
            }

            private void Expect(string token)
            {
                var found = Take();
                if (found != token) throw new FormatException("Expected '" + token + "' but found '" + found + "' in $filter.");
            }

            private string Literal()
            {
                var token = Take();
                if (!token.StartsWith("'")) throw new FormatException("Expected a quoted text but found '" + token + "' in $filter.");
                return token.Substring(1, token.Length - 2).Replace("''", "'");
            }
        }
    }
}
