// Stand-in for the licence web service that SoloLicenseWebApi.SoloLicense (010) calls: SOAP 1.1,
// document/literal wrapped, namespace http://tempuri.org/. It never issues a licence, answering each
// operation with the refusal its caller understands:
//   CheckLicense*                       -> Result false, no releaseVersion (Licensing.LoadLicense deletes the file)
//   RetrieveLicense*, CheckLockedMaster -> no Result (Nothing: no licence), requestExists false
//   RequestLicense* and anything else   -> SOAP Fault (the dialogs show "request submit problem")
// `mono LicenseService.exe ADDRESS PORT` serves http://ADDRESS:PORT/ ; the program reaches it through
// its ini setting [licensing] url=http://ADDRESS:PORT/sololicense.asmx
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Security;
using System.Text;
using System.Xml;

namespace LicenseServiceStandIn
{
    public class LicenseServer
    {
        const string Tempuri = "http://tempuri.org/";
        readonly HttpListener _listener = new HttpListener();

        public LicenseServer(string address, int port)
        {
            Url = "http://" + address + ":" + port + "/sololicense.asmx";
            _listener.Prefixes.Add("http://" + address + ":" + port + "/");
        }

        public string Url { get; }

        /// <summary>The operations received, in order ("?" for a request that was not a SOAP call).</summary>
        public readonly List<string> Calls = new List<string>();

        public void Start()
        {
            _listener.Start();
            _listener.BeginGetContext(OnContext, null);
        }

        public void Stop() => _listener.Close();

        void OnContext(IAsyncResult ar)
        {
            HttpListenerContext ctx;
            try { ctx = _listener.EndGetContext(ar); _listener.BeginGetContext(OnContext, null); }
            catch (Exception) { return; }   // stopped
            string op = null;
            try
            {
                var doc = new XmlDocument();
                using (var reader = new StreamReader(ctx.Request.InputStream, Encoding.UTF8)) doc.LoadXml(reader.ReadToEnd());
                var ns = new XmlNamespaceManager(doc.NameTable);
                ns.AddNamespace("soap", "http://schemas.xmlsoap.org/soap/envelope/");
                XmlElement call = doc.SelectSingleNode("/soap:Envelope/soap:Body/*", ns) as XmlElement;
                if (call != null && call.NamespaceURI == Tempuri && (ctx.Request.Headers["SOAPAction"] ?? "").Trim('"') == Tempuri + call.LocalName)
                    op = call.LocalName;
            }
            catch (XmlException) { }
            Console.WriteLine("{0} {1}", op ?? "(not a SOAP call)", ctx.Request.RemoteEndPoint);
            lock (Calls) Calls.Add(op ?? "?");
            string body, inner = null;
            if (op != null && op.StartsWith("CheckLicense"))
                inner = "<" + op + "Result>false</" + op + "Result>";
            else if (op != null && (op.StartsWith("RetrieveLicense") || op.StartsWith("RetrieveVisibluLicense") || op == "CheckLockedMasterLicense"))
                inner = "<requestExists>false</requestExists>";
            if (inner != null)
            {
                ctx.Response.StatusCode = 200;
                body = "<" + op + "Response xmlns=\"" + Tempuri + "\">" + inner + "</" + op + "Response>";
            }
            else
            {
                ctx.Response.StatusCode = 500;
                body = "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" +
                       SecurityElement.Escape(op == null ? "Not a SOAP 1.1 call of http://tempuri.org/" : op + " refused: this licence service issues no licences") +
                       "</faultstring></soap:Fault>";
            }
            byte[] data = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" + body + "</soap:Body></soap:Envelope>");
            ctx.Response.ContentType = "text/xml; charset=utf-8";
            ctx.Response.ContentLength64 = data.Length;
            ctx.Response.OutputStream.Write(data, 0, data.Length);
            ctx.Response.Close();
        }
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            if (args.Length != 2) { Console.Error.WriteLine("usage: LicenseService.exe ADDRESS PORT"); Environment.Exit(2); }
            var server = new LicenseServer(args[0], int.Parse(args[1]));
            server.Start();
            Console.WriteLine("Licence service stand-in (always refuses) at " + server.Url);
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
        }
    }
}
