// Stand-in plumbing shared by the SOAP stand-ins in stubs/ (stubs/AllaDex references it): an
// HttpListener on 127.0.0.1 that reads a SOAP 1.1 document/literal wrapped request, hands its
// operation and parameters to the stand-in, and writes <OpResponse><OpResult>text</OpResult></OpResponse>,
// an empty <OpResponse/> for a void operation, or a SOAP fault (HTTP 500) when the stand-in throws.
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Security;
using System.Text;
using System.Threading;
using System.Xml;

namespace Stubs
{
    public abstract class SoapListener
    {
        readonly string ns;
        HttpListener listener;

        protected SoapListener(string ns) { this.ns = ns; }

        public int Port { get; private set; }
        public string BaseUrl { get { return "http://127.0.0.1:" + Port + "/"; } }

        // Port 0 takes a free port.
        public void Start(int port)
        {
            if (port == 0)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            Port = port;
            listener = new HttpListener();
            listener.Prefixes.Add(BaseUrl);
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Stop() { listener.Close(); }

        void Serve()
        {
            while (true)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); } catch (Exception) { return; }
                lock (this) Answer(context);
            }
        }

        void Answer(HttpListenerContext context)
        {
            var response = context.Response;
            byte[] body;
            if (context.Request.HttpMethod != "POST")
            {
                body = Get(context.Request.Url.PathAndQuery);
                if (body == null) response.StatusCode = 404;
            }
            else
            {
                string op = "", xml;
                try
                {
                    var request = new XmlDocument();
                    request.Load(context.Request.InputStream);
                    var call = (XmlElement)request.GetElementsByTagName("Body", "http://schemas.xmlsoap.org/soap/envelope/")[0].FirstChild;
                    op = call.LocalName;
                    var args = new Dictionary<string, string>();
                    foreach (XmlNode child in call.ChildNodes) args[child.LocalName] = child.InnerText;
                    string result = Handle(op, args, context.Request);
                    xml = "<" + op + "Response xmlns=\"" + ns + "\">" + (result == null ? "" :
                        "<" + op + "Result>" + SecurityElement.Escape(result) + "</" + op + "Result>") + "</" + op + "Response>";
                }
                catch (Exception ex)
                {
                    response.StatusCode = 500;
                    xml = "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" +
                        SecurityElement.Escape(op + ": " + ex.Message) + "</faultstring></soap:Fault>";
                }
                response.ContentType = "text/xml; charset=utf-8";
                body = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope " +
                    "xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" + xml + "</soap:Body></soap:Envelope>");
            }
            if (body != null) response.OutputStream.Write(body, 0, body.Length);
            response.Close();
        }

        // The operation's result text, or null for a void operation.
        protected abstract string Handle(string op, Dictionary<string, string> args, HttpListenerRequest request);

        // The body of a plain GET of this path and query, or null for 404.
        protected virtual byte[] Get(string path) { return null; }
    }
}
