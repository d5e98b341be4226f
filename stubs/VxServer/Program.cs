// Stands in for the Telos VX studio server (VX text protocol on TCP 20518, telnet console on TCP 24,
// Livewire routing list on TCP 93), keeping its own model of studios, shows, lines, hybrids and address book.
//
//   mono VxServer.exe 127.0.0.x [password=PW] [model=iQ6|Hx6|Nx12] [version=2.3.4] [softphone=ip:port]
//
// password: what "login cc" must carry (default empty); model/version: the console's firmware line and the
// server_version reply; softphone: the SIP address of the studios' master handset when it is a softphone
// (the program never tells the VX): a line taken on hybrid 0 is called there, and hung up when it leaves. Ports below 1024 need root (or CAP_NET_BIND_SERVICE); without it only 20518 is served.
// Standard input takes VX commands as the operator of studio 1 ("select studio id = 2" switches), plus:
//   ring studio.line#N number="5551234", caller_id="Jane"   a caller rings in on line N
//   answer studio.line#N                                     the far end picks up an outgoing call
//   hangup studio.line#N                                     the far end hangs up
// The same commands are accepted from any client on 20518.
using System;
using System.Linq;
using System.Net;
using System.Threading;

namespace VxServerStandIn
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            IPAddress address;
            if (args.Length == 0 || !IPAddress.TryParse(args[0], out address))
            {
                Console.Error.WriteLine("usage: VxServer.exe 127.0.0.x [password=PW] [model=iQ6|Hx6|Nx12] [version=2.3.4] [softphone=ip:port]");
                Environment.Exit(2);
                return;
            }
            var options = args.Skip(1).Select(a => a.Split(new[] { '=' }, 2)).ToDictionary(a => a[0], a => a.Length > 1 ? a[1] : "");
            var server = new VxServer(address);
            string value;
            if (options.TryGetValue("password", out value)) server.Password = value;
            if (options.TryGetValue("model", out value)) server.ConsoleModel = value;
            if (options.TryGetValue("version", out value)) server.Version = value;
            if (options.TryGetValue("softphone", out value))
                server.Softphone = new IPEndPoint(IPAddress.Parse(value.Substring(0, value.LastIndexOf(':'))), int.Parse(value.Substring(value.LastIndexOf(':') + 1)));
            server.Start();
            Console.WriteLine("VX stand-in on {0} (uid {1})", address, server.Mac);
            string line;
            while ((line = Console.ReadLine()) != null)
                Console.WriteLine(server.Execute(line));
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
