// Stand-in for the two web lookups of DialogFirstTimeLocationSettings (010):
//  - "what is my IP" (automation.whatismyip.com): a request without an ip parameter is answered, as
//    plain text, with the address the request came from;
//  - the geo lookup (api.ipinfodb.com v2 ip_query.php): a request with ?ip=A is answered with the
//    <Response> XML the dialog parses, for the row of the table whose address prefix is the longest
//    that A starts with (Status "IP NOT FOUND" when none does).
// `mono GeoIp.exe ADDRESS PORT TABLE` serves http://ADDRESS:PORT/ ; TABLE has one tab-separated line per
// range: prefix, CountryCode, CountryName, RegionName, City (e.g. "127.0.0.<TAB>GB<TAB>United Kingdom<TAB>England<TAB>Manchester").
// The program reaches it through its ini: [regional] ipLookupUrl=http://ADDRESS:PORT/ip and
// geoLookupUrl=http://ADDRESS:PORT/ip_query.php?ip={0}
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Text;

namespace GeoIpStandIn
{
    public class GeoIpServer
    {
        readonly HttpListener _listener = new HttpListener();
        readonly string[][] _table;

        public GeoIpServer(string address, int port, string tableFile)
        {
            BaseUrl = "http://" + address + ":" + port + "/";
            _listener.Prefixes.Add(BaseUrl);
            _table = File.ReadAllLines(tableFile).Where(l => l.Trim().Length > 0).Select(l => l.Split('\t')).ToArray();
        }

        public string BaseUrl { get; }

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
            string ip = ctx.Request.QueryString["ip"], reply;
            if (ip == null)
            {
                reply = ctx.Request.RemoteEndPoint.Address.ToString();
                ctx.Response.ContentType = "text/plain";
            }
            else
            {
                string[] row = _table.Where(r => r.Length >= 5 && ip.StartsWith(r[0])).OrderByDescending(r => r[0].Length).FirstOrDefault();
                var xml = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<Response>\n  <Ip>" + SecurityElement.Escape(ip) + "</Ip>\n");
                xml.Append("  <Status>" + (row == null ? "IP NOT FOUND" : "OK") + "</Status>\n");
                if (row != null)
                {
                    string[] names = { "CountryCode", "CountryName", "RegionName", "City" };
                    for (int i = 0; i < names.Length; i++) xml.Append("  <" + names[i] + ">" + SecurityElement.Escape(row[i + 1]) + "</" + names[i] + ">\n");
                }
                reply = xml.Append("</Response>\n").ToString();
                ctx.Response.ContentType = "text/xml";
            }
            Console.WriteLine("{0} {1}", ctx.Request.RemoteEndPoint, ctx.Request.Url.PathAndQuery);
            byte[] data = Encoding.UTF8.GetBytes(reply);
            ctx.Response.ContentLength64 = data.Length;
            ctx.Response.OutputStream.Write(data, 0, data.Length);
            ctx.Response.Close();
        }
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            if (args.Length != 3) { Console.Error.WriteLine("usage: GeoIp.exe ADDRESS PORT TABLE"); Environment.Exit(2); }
            var server = new GeoIpServer(args[0], int.Parse(args[1]), args[2]);
            server.Start();
            Console.WriteLine("Geo-IP stand-in at " + server.BaseUrl);
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
        }
    }
}
