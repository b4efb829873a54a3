using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Xml.Linq;
using DynamicsLibrary;
using DynamicsLibrary.Interfaces;
using DynamicsSignIn;
using DynamicsWebApi;
using Xunit;

// The calling program: a Dynamics in an AppDomain of its own, whose .config points the sign-in at the stand-in.
public class Caller : MarshalByRefObject, IDynamics
{
    private readonly IDynamics _dynamics = new Dynamics();

    public bool Authenticate(string resource, string username, string password, ref string melding) => _dynamics.Authenticate(resource, username, password, ref melding);

    public string GetContacts(string achternaam = "", string voorletters = "", string voornaam = "", string geboortedatum = "", string postcode = "") =>
        _dynamics.GetContacts(achternaam, voorletters, voornaam, geboortedatum, postcode);

    public string GetContactDetails(string contactId) => _dynamics.GetContactDetails(contactId);
}

public class DynamicsTests : IDisposable
{
    // c1 and c2 are partners through _tpo_partnerid_value, c4 and c5 through the link table l1;
    // c3's only opportunity is closed, c2 has none.
    private const string Data = @"{
  'users': [ { 'username': 'adviseur@example.nl', 'password': 'geheim' } ],
  'contacts': [
    { 'contactid': 'c1', 'lastname': 'Jansen', 'firstname': 'Pieter', 'tpo_initials': 'P.', 'birthdate': '1980-05-01', '_tpo_partnerid_value': 'c2' },
    { 'contactid': 'c2', 'lastname': 'Vries', 'middlename': 'de', 'tpo_initials': 'M.', 'birthdate': '1982-03-12', '_tpo_partnerid_value': 'c1' },
    { 'contactid': 'c3', 'lastname': 'Jansma', 'tpo_initials': 'K.', 'birthdate': '1980-05-01' },
    { 'contactid': 'c4', 'lastname': 'Bakker', 'tpo_initials': 'A.', 'birthdate': '1985-08-20', '_tpo_partnerlinkid_value': 'l1' },
    { 'contactid': 'c5', 'lastname': 'Bakker', 'tpo_initials': 'B.', 'birthdate': '1984-01-05', '_tpo_partnerlinkid_value': 'l1' } ],
  'opportunities': [
    { '_customerid_value': 'c1', 'statecode': 0, 'tpo_uniqueid': 'D-1' },
    { '_customerid_value': 'c3', 'statecode': 1, 'tpo_uniqueid': 'D-3' },
    { '_customerid_value': 'c4', 'statecode': 0, 'tpo_uniqueid': 'D-4' },
    { '_customerid_value': 'c5', 'statecode': 0, 'tpo_uniqueid': 'D-5' } ],
  'tpo_koppelingstabelpartnerses': [ { 'tpo_koppelingstabelpartnersid': 'l1', '_tpo_partner1id_value': 'c4', '_tpo_partner2id_value': 'c5' } ],
  'tpo_childrens': [
    { 'tpo_childrenid': 'k1', 'tpo_firstname': 'Sanne', 'tpo_birthdate': '2012-07-01', '_tpo_parent1id_value': 'c1', '_tpo_parent2id_value': 'c2' },
    { 'tpo_childrenid': 'k2', 'tpo_firstname': 'Tim', 'tpo_birthdate': '2009-02-14', '_tpo_parent1id_value': 'c2', '_tpo_parent2id_value': 'c1' } ]
}";

    private readonly string _dir = Path.Combine(Path.GetTempPath(), "dyn" + Guid.NewGuid().ToString("N"));
    private readonly HttpListener _signIn;
    private readonly HttpListener _webApi;
    private readonly string _resource;
    private readonly AppDomain _caller;
    private readonly IDynamics _dynamics;

    public DynamicsTests()
    {
        Directory.CreateDirectory(_dir);
        var data = Path.Combine(_dir, "data.json");
        File.WriteAllText(data, Data);
        int signInPort = FreePort(), webApiPort = FreePort();
        _signIn = SignInServer.Start(signInPort, data);
        _webApi = WebApiServer.Start(webApiPort, data);
        _resource = $"http://127.0.0.1:{webApiPort}/";
        var config = Path.Combine(_dir, "caller.config");
        File.WriteAllText(config, "<configuration><appSettings><add key='DynamicsTokenUrl' value='http://127.0.0.1:" + signInPort + "/tenant/oauth2/token' /></appSettings></configuration>");
        _caller = AppDomain.CreateDomain("caller", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config });
        _dynamics = (IDynamics)_caller.CreateInstanceAndUnwrap(typeof(Caller).Assembly.FullName, typeof(Caller).FullName);
    }

    public void Dispose()
    {
        AppDomain.Unload(_caller);
        _signIn.Stop();
        _webApi.Stop();
        Directory.Delete(_dir, true);
    }

    private static int FreePort()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        return port;
    }

    private void SignIn()
    {
        var melding = "";
        Assert.True(_dynamics.Authenticate(_resource, "adviseur@example.nl", "geheim", ref melding), melding);
    }

    // "contact>partner" for each contact found.
    private static string[] Found(string xml)
    {
        return XDocument.Parse(xml).Descendants("ContactOutput")
            .Select(o => o.Element("Contact").Element("Contactid").Value + ">" + o.Element("Partner")?.Element("Contactid").Value).ToArray();
    }

    [Fact]
    public void Authenticate_SignsIn()
    {
        var melding = "";
        Assert.True(_dynamics.Authenticate(_resource, "adviseur@example.nl", "geheim", ref melding));
        Assert.Equal("", melding);
    }

    [Fact]
    public void Authenticate_RefusedSignIn_GivesFalseAndReason()
    {
        var melding = "";
        Assert.False(_dynamics.Authenticate(_resource, "adviseur@example.nl", "fout", ref melding));
        Assert.Contains("invalid_grant", melding);
    }

    [Fact]
    public void GetContacts_GivesContactsWithOpenOpportunityAndTheirPartner()
    {
        SignIn();
        var xml = _dynamics.GetContacts("Jans");

        Assert.Equal(new[] { "c1>c2" }, Found(xml));
        var contact = XDocument.Parse(xml).Descendants("Contact").Single();
        Assert.Equal("Jansen", contact.Element("Lastname").Value);
        Assert.Equal("01-05-1980", contact.Element("Geboortedatum").Value);
    }

    [Fact]
    public void GetContacts_FiltersOnBirthDate()
    {
        SignIn();
        Assert.Equal(new[] { "c4>c5" }, Found(_dynamics.GetContacts(geboortedatum: "1985-08-20")));
    }

    [Fact]
    public void PartnerThroughLinkTable_IsTheOtherContactFromEitherSide()
    {
        SignIn();
        Assert.Equal(new[] { "c4>c5", "c5>c4" }, Found(_dynamics.GetContacts("Bakker")));
        Assert.Equal("c5", XDocument.Parse(_dynamics.GetContactDetails("c4")).Root.Element("Partner").Element("Contactid").Value);
        Assert.Equal("c4", XDocument.Parse(_dynamics.GetContactDetails("c5")).Root.Element("Partner").Element("Contactid").Value);
    }

    [Fact]
    public void GetContactDetails_GivesDossierNumberPartnerAndChildrenByBirthDate()
    {
        SignIn();
        var output = XDocument.Parse(_dynamics.GetContactDetails("c1")).Root;

        Assert.Equal("D-1", output.Element("tpo_uniqueid").Value);
        Assert.Equal("Pieter", output.Element("Contact").Element("Firstname").Value);
        Assert.Equal(new[] { "Tim", "Sanne" }, output.Element("Contact").Descendants("tpo_firstname").Select(e => e.Value));
        Assert.Equal("c2", output.Element("Partner").Element("Contactid").Value);
        Assert.Equal(2, output.Element("Partner").Descendants("Child").Count());
    }
}
