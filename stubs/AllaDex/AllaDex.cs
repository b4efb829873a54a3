// Stand-in for the file service "AllaDex" (SOAP 1.1, namespace http://files.vendor.example/) that
// Cyrilia.DraleRio.Wrapper calls through AllaDex.AllaDex. GenerateKeySet gives the RSA key set of a
// licence code (made once), Authorize a session key encrypted with it (PKCS#1 v1.5), and DownloadFile,
// for a session of that licence, the URL on which this server serves the stored document over plain
// HTTP. A document is stored as the consumer's upload leaves it: AES-CBC/PKCS7 encrypted, its key and
// IV in <AesKey><Key/><IV/></AesKey>, RSA-encrypted with the licence's key set and handed back to the
// one who stores it (Store, or printed for each document named on the command line). Each answer is
// <anyRoot><HasError/>…</anyRoot>, with an <Error> block where the request does not fit.
// By hand: mono AllaDex.exe [port] [<licence>\<invitation>\<document>\document.zip=<file> …]
//   (default port 8092; URL http://127.0.0.1:<port>/AllaDex.asmx)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Security.Cryptography;
using System.Text;
using System.Threading;

namespace Stubs
{
    public class AllaDexServer : SoapListener
    {
        readonly Dictionary<string, RSACryptoServiceProvider> keySets = new Dictionary<string, RSACryptoServiceProvider>();
        readonly Dictionary<string, string> sessions = new Dictionary<string, string>();   // session key -> licence code
        readonly Dictionary<string, byte[]> documents = new Dictionary<string, byte[]>();  // path\fileName -> encrypted file
        readonly Dictionary<string, byte[]> downloads = new Dictionary<string, byte[]>();  // URL path -> encrypted file

        public AllaDexServer() : base("http://files.vendor.example/") { }

        public string Url { get { return BaseUrl + "AllaDex.asmx"; } }

        static void Main(string[] args)
        {
            var server = new AllaDexServer();
            server.Start(args.Length > 0 ? int.Parse(args[0]) : 8092);
            Console.WriteLine("AllaDex: " + server.Url);
            foreach (string document in args.Skip(1))
            {
                string[] parts = document.Split(new[] { '=' }, 2);
                Console.WriteLine(parts[0] + " key: " + server.Store(parts[0], File.ReadAllBytes(parts[1])));
            }
            Thread.Sleep(Timeout.Infinite);
        }

        // Stores a document under <licence>\…\<fileName> and returns its key: base64 RSA ciphertext
        // of the AES key XML.
        public string Store(string path, byte[] content)
        {
            lock (this)
            {
                var aes = Aes.Create();
                documents[path] = aes.CreateEncryptor().TransformFinalBlock(content, 0, content.Length);
                string keyXml = "<AesKey><Key>" + Convert.ToBase64String(aes.Key) + "</Key><IV>" + Convert.ToBase64String(aes.IV) + "</IV></AesKey>";
                return Convert.ToBase64String(KeySet(path.Split('\\')[0]).Encrypt(Encoding.UTF8.GetBytes(keyXml), false));
            }
        }

        RSACryptoServiceProvider KeySet(string licCode)
        {
            RSACryptoServiceProvider keySet;
            if (!keySets.TryGetValue(licCode, out keySet)) keySets[licCode] = keySet = new RSACryptoServiceProvider(1024);
            return keySet;
        }

        protected override string Handle(string op, Dictionary<string, string> args, HttpListenerRequest request)
        {
            string content, licCode;
            switch (op)
            {
                case "GenerateKeySet":
                    if (args["appKey"] == "" || args["licCode"] == "") return Error(op, "Applicatie of licentiecode ontbreekt.");
                    content = SecurityElement.Escape(KeySet(args["licCode"]).ToXmlString(true));
                    break;
                case "Authorize":
                    if (args["appKey"] == "" || !keySets.ContainsKey(args["licCode"])) return Error(op, "Geen sleutelset voor deze licentie.");
                    var session = new byte[24];
                    RandomNumberGenerator.Create().GetBytes(session);
                    sessions[Convert.ToBase64String(session)] = args["licCode"];
                    content = Convert.ToBase64String(keySets[args["licCode"]].Encrypt(session, false));
                    break;
                case "DownloadFile":
                    string path = args["path"] + "\\" + args["fileName"];
                    byte[] file;
                    if (!sessions.TryGetValue(Convert.ToBase64String(Convert.FromBase64String(args["sessionKey"])), out licCode) ||
                        !path.StartsWith(licCode + "\\")) return Error(op, "Ongeldige sessiesleutel voor " + path + ".");
                    if (!documents.TryGetValue(path, out file)) return Error(op, "Bestand niet gevonden: " + path + ".");
                    string name = "/files?id=" + Guid.NewGuid().ToString("N") + "&name=" + args["fileName"];
                    downloads[name] = file;
                    content = SecurityElement.Escape(BaseUrl.TrimEnd('/') + name);
                    break;
                default:
                    throw new NotSupportedException("not served by this stand-in");
            }
            return "<anyRoot><HasError>false</HasError><Result><Content>" + content + "</Content></Result></anyRoot>";
        }

        protected override byte[] Get(string path)
        {
            byte[] file;
            return downloads.TryGetValue(path, out file) ? file : null;
        }

        static string Error(string op, string message)
        {
            return "<anyRoot><HasError>true</HasError><Error><Message>" + SecurityElement.Escape(message) +
                "</Message><Name>" + op + "</Name></Error></anyRoot>";
        }
    }
}
