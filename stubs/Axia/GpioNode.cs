// Stands in for the GPIO side of an Axia/Telos Livewire node: ports of five GPI and five GPO pins, set by
// "GPI|GPO n sssss" (H/h high, L/l low, x unchanged; lines end in CR) and reported, CRLF-ended, to the clients that
// sent "ADD GPI" / "ADD GPO" as 002's AxiaAudioDriver parses them: on subscribing every port's state in lower case,
// then on each change the port's pins with the changed ones in capitals. LOGIN is accepted; anything else is an ERROR.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace AxiaStandIn
{
    public class GpioNode : IDisposable
    {
        class Client
        {
            public NetworkStream Stream;
            public readonly HashSet<string> Subscribed = new HashSet<string>();
        }

        readonly object _lock = new object();
        readonly TcpListener _listener;
        readonly List<Client> _clients = new List<Client>();
        readonly int[] _ports;
        readonly Dictionary<string, char[]> _pins = new Dictionary<string, char[]>();   // "GPI 3" -> levels h/l

        public GpioNode(IPAddress address, int port, IEnumerable<int> gpioPorts)
        {
            _ports = gpioPorts.Distinct().OrderBy(n => n).ToArray();
            foreach (var n in _ports)
            {
                _pins["GPI " + n] = "hhhhh".ToCharArray();
                _pins["GPO " + n] = "hhhhh".ToCharArray();
            }
            _listener = new TcpListener(address, port);
            _listener.Start();
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public int Port => ((IPEndPoint)_listener.LocalEndpoint).Port;

        /// <summary>The levels of a port's pins, e.g. State("GPO", 3) = "hhlhh".</summary>
        public string State(string kind, int port)
        {
            lock (_lock) return new string(_pins[kind + " " + port]);
        }

        /// <summary>Applies a command as the node's own wiring (stdin): as from a client, without a reply.</summary>
        public void Apply(string line) => Apply(line, null);

        void Accept()
        {
            while (true)
            {
                System.Net.Sockets.TcpClient tcp;
                try { tcp = _listener.AcceptTcpClient(); } catch (Exception) { return; }
                var c = new Client { Stream = tcp.GetStream() };
                lock (_lock) _clients.Add(c);
                new Thread(() => Serve(c)) { IsBackground = true }.Start();
            }
        }

        void Serve(Client c)
        {
            var line = new StringBuilder();
            var buf = new byte[1024];
            int count;
            try
            {
                while ((count = c.Stream.Read(buf, 0, buf.Length)) > 0)
                {
                    foreach (var ch in Encoding.ASCII.GetString(buf, 0, count))
                    {
                        if (ch != '\r' && ch != '\n') { line.Append(ch); continue; }
                        if (line.Length > 0) Apply(line.ToString(), c);
                        line.Clear();
                    }
                }
            }
            catch (Exception) { }
            lock (_lock) _clients.Remove(c);
            c.Stream.Close();
        }

        void Apply(string line, Client from)
        {
            Console.WriteLine("< {0}", line);
            var f = line.Trim().Split(' ');
            lock (_lock)
            {
                if (f[0] == "LOGIN") return;
                if (f[0] == "ADD" && f.Length == 2 && (f[1] == "GPI" || f[1] == "GPO"))
                {
                    if (from == null) return;
                    from.Subscribed.Add(f[1]);
                    foreach (var n in _ports) Send(from, f[1] + " " + n + " " + new string(_pins[f[1] + " " + n]));
                    return;
                }
                char[] pins;
                if (f.Length == 3 && _pins.TryGetValue(f[0] + " " + f[1], out pins) && f[2].Length == 5 && f[2].All(ch => "HhLlx".IndexOf(ch) >= 0))
                {
                    var report = new char[5];
                    bool changed = false;
                    for (int i = 0; i < 5; i++)
                    {
                        char level = f[2][i] == 'x' ? pins[i] : char.ToLower(f[2][i]);
                        changed |= level != pins[i];
                        report[i] = level != pins[i] ? char.ToUpper(level) : level;
                        pins[i] = level;
                    }
                    if (!changed) return;
                    foreach (var c in _clients.Where(k => k.Subscribed.Contains(f[0])).ToList()) Send(c, f[0] + " " + f[1] + " " + new string(report));
                    return;
                }
                if (from != null) Send(from, "ERROR unknown command or port: " + line);
                else Console.WriteLine("unknown command or port: {0}", line);
            }
        }

        static void Send(Client c, string line)
        {
            var bytes = Encoding.ASCII.GetBytes(line + "\r\n");
            try { c.Stream.Write(bytes, 0, bytes.Length); } catch (Exception) { }   // a closed client leaves in Serve
        }

        public void Dispose()
        {
            _listener.Stop();
            lock (_lock) foreach (var c in _clients) c.Stream.Close();
        }
    }
}
