// Stand-in for the online advice service "briraliaws" (SOAP 1.1, namespace
// http://www.cyrilia.nl/briraliaws) that Cyrilia.DraleRio.Wrapper calls through
// BriraliaReferenceTest.DraleRio. It keeps the invitations it receives in memory, each under the
// id it hands out and the customer code (HTTP header "klantcode") that sent it, and answers the
// operations the Wrapper calls from that store; an invalid request gets <error><code/><mesg/></error>.
// By hand: mono BriraliaWs.exe [port]   (default 8091; URL http://127.0.0.1:<port>/briraliaws.asmx)
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Security;
using System.Threading;
using System.Xml;

namespace Stubs
{
    public class BriraliaWsServer : SoapListener
    {
        public class Invitation { public string Klantcode, Xml; public int Status = 1; }

        public readonly Dictionary<string, Invitation> Invitations = new Dictionary<string, Invitation>();
        // The klantcode header of each call, in order.
        public readonly List<string> Klantcodes = new List<string>();

        public BriraliaWsServer() : base("http://www.cyrilia.nl/briraliaws") { }

        public string Url { get { return BaseUrl + "briraliaws.asmx"; } }

        static void Main(string[] args)
        {
            var server = new BriraliaWsServer();
            server.Start(args.Length > 0 ? int.Parse(args[0]) : 8091);
            Console.WriteLine("BriraliaOnlineWS: " + server.Url);
            Thread.Sleep(Timeout.Infinite);
        }

        protected override string Handle(string op, Dictionary<string, string> args, HttpListenerRequest request)
        {
            string klantcode = request.Headers["klantcode"] ?? "";
            Klantcodes.Add(klantcode);
            if (klantcode == "") return Error(5000, "Geen klantcode meegegeven.");
            Invitation invitation;
            switch (op)
            {
                case "VerwerkUitnodiging":
                    var uitnodiging = Load(args["uitnodiging"]);
                    if (uitnodiging == null) return Error(1012, "De uitnodiging is geen XML.");
                    string id = Guid.NewGuid().ToString();
                    Invitations[id] = new Invitation { Klantcode = klantcode, Xml = uitnodiging.OuterXml };
                    return "<resultaat>" + id + "</resultaat>";
                case "GetStatussen":
                    var invoer = Load(args["invoer"]);
                    if (invoer == null) return Error(1012, "De invoer is geen XML.");
                    // The invitations named in the input, or all of this customer's when it names none.
                    var ids = Ids(invoer).ToList();
                    return "<resultaat>" + string.Concat(Invitations.Where(i => i.Value.Klantcode == klantcode &&
                        (ids.Count == 0 || ids.Contains(i.Key))).Select(i => "<uitnodiging id=\"" + i.Key +
                        "\" status=\"" + i.Value.Status + "\" />")) + "</resultaat>";
                case "SetStatus":
                    invitation = Find(args["adviesID"], klantcode);
                    int status = int.Parse(args["status"]);
                    if (invitation == null || status < 0 || status > 4) throw new ArgumentException("onbekende uitnodiging of status");
                    invitation.Status = status;
                    return null;
                case "RemoveUitnodiging":
                    if (Find(args["uitnodigingID"], klantcode) == null) return Error(1009, "Uitnodiging niet gevonden.");
                    Invitations.Remove(args["uitnodigingID"]);
                    return "<resultaat><verwijderd>" + SecurityElement.Escape(args["uitnodigingID"]) + "</verwijderd></resultaat>";
                case "GetAdviesAdviseur":
                    invoer = Load(args["invoer"]);
                    if (invoer == null) return Error(1012, "De invoer is geen XML.");
                    invitation = Find(Ids(invoer).FirstOrDefault(), klantcode);
                    if (invitation == null) return Error(1006, "Advies niet gevonden.");
                    return "<resultaat><advies status=\"" + invitation.Status + "\">" + invitation.Xml + "</advies></resultaat>";
                case "GetOverzichtAdviseur":
                case "GetOverzichtKlant":
                    invitation = Find(args["uitnodigingId"], klantcode);
                    if (invitation == null) return Error(1014, "Uitnodiging niet gevonden.");
                    return "<resultaat><overzicht voor=\"" + (op == "GetOverzichtKlant" ? "klant" : "adviseur") +
                        "\" status=\"" + invitation.Status + "\">" + invitation.Xml + "</overzicht></resultaat>";
                case "GetDocumentenOverzicht":
                    invitation = Find(args["uitnodigingID"], klantcode);
                    if (invitation == null) return Error(1006, "Uitnodiging niet gevonden.");
                    // The documents the stored invitation names.
                    return "<documenten>" + string.Concat(Load(invitation.Xml).GetElementsByTagName("document")
                        .Cast<XmlElement>().Select(d => d.OuterXml)) + "</documenten>";
            }
            throw new NotSupportedException("not served by this stand-in");
        }

        Invitation Find(string id, string klantcode)
        {
            Invitation invitation;
            return id != null && Invitations.TryGetValue(id, out invitation) && invitation.Klantcode == klantcode ? invitation : null;
        }

        // The text of each leaf element: the invitation ids an input names.
        static IEnumerable<string> Ids(XmlElement invoer)
        {
            return invoer.SelectNodes("descendant-or-self::*[not(*)]").Cast<XmlElement>()
                .Select(e => e.InnerText.Trim()).Where(t => t != "");
        }

        static XmlElement Load(string xml)
        {
            var document = new XmlDocument();
            try { document.LoadXml(xml); } catch (XmlException) { return null; }
            return document.DocumentElement;
        }

        static string Error(int code, string mesg)
        {
            return "<error><code>" + code + "</code><mesg>" + SecurityElement.Escape(mesg) + "</mesg></error>";
        }
    }
}
