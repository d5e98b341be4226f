// Stands in for the Telos VX studio server: the VX text protocol on TCP 20518. Each CRLF command carries
// " $trxi=N"; the reply is one whole line ending with the same token; lines without it are events, pushed
// to every client that selected the studio (003_VelroToVX/src VxTcpClient.cs, VxStudio.cs, VXSystem.cs).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace VxServerStandIn
{
    public class VxServer : IDisposable
    {
        public const int Port = 20518;

        class Client
        {
            public Stream Stream;
            public bool LoggedIn;
            public Studio Studio;
            public string Mode = "";

            public void Send(string line)
            {
                byte[] data = Encoding.ASCII.GetBytes(line + "\r\n");
                lock (this) Stream.Write(data, 0, data.Length);   // one write per line: the client does not rejoin split lines
            }
        }

        public readonly Model Model = new Model();
        public readonly IPAddress Address;
        public string Password = "", Version = "2.3.4", ConsoleModel = "iQ6";
        public IPEndPoint Softphone;   // the studios' master handset as a SIP softphone; null: a plain handset
        readonly List<Client> _clients = new List<Client>();
        readonly List<TcpListener> _listeners = new List<TcpListener>();
        readonly Client _operator;   // commands typed on standard input (or passed to Execute)

        public VxServer(IPAddress address)
        {
            Address = address;
            _operator = new Client { LoggedIn = true, Studio = Model.Studios[0] };
        }

        /// <summary>MAC of the stand-in: 00A01D plus the last three bytes of its address, e.g. 00A01D000021.</summary>
        public string Mac
        {
            get { return "00A01D" + string.Concat(Address.GetAddressBytes().Skip(1).Select(b => b.ToString("X2"))); }
        }

        public void Start()
        {
            Listen(Port, true, s => Serve(s));
            foreach (int port in new[] { 24, 93 })
                Listen(port, false, s => new VxConsole(this, s, port == 24).Run());
        }

        void Listen(int port, bool required, Action<Stream> serve)
        {
            var listener = new TcpListener(Address, port);
            try { listener.Start(); }
            catch (SocketException ex) when (!required) { Console.Error.WriteLine("port {0} not served: {1}", port, ex.Message); return; }
            _listeners.Add(listener);
            new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        var tcp = listener.AcceptTcpClient();
                        new Thread(() => { using (tcp) try { serve(tcp.GetStream()); } catch (Exception) { } }) { IsBackground = true }.Start();
                    }
                }
                catch (Exception) { }   // listener stopped
            }) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            foreach (var l in _listeners) l.Stop();
            lock (Model) foreach (var c in _clients) c.Stream.Close();
        }

        void Serve(Stream stream)
        {
            var client = new Client { Stream = stream };
            lock (Model) _clients.Add(client);
            try
            {
                client.Send(string.Format("indi cc server_version=\"{0}\"", Version));   // FirmwareCheckVx waits for it
                var reader = new StreamReader(stream, Encoding.ASCII);
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    Match m = Regex.Match(line, @"\s*\$trxi=(\S+)");
                    string reply = Execute(client, m.Success ? line.Remove(m.Index, m.Length) : line);
                    client.Send(m.Success ? reply + " $trxi=" + m.Groups[1].Value : reply);
                }
            }
            finally { lock (Model) _clients.Remove(client); }
        }

        /// <summary>Runs a command as the operator at the stand-in (standard input), e.g. ring studio.line#2 number="5551234".</summary>
        public string Execute(string command)
        {
            return Execute(_operator, command);
        }

        string Execute(Client c, string command)
        {
            Match m = Regex.Match(command.Trim(), @"^(\S+)\s*(\S*)\s*(.*)$");
            string verb = m.Groups[1].Value, obj = m.Groups[2].Value, rest = m.Groups[3].Value;
            string target = obj.Split('#')[0];
            int index;
            int.TryParse(obj.Contains("#") ? obj.Substring(obj.IndexOf('#') + 1) : "", out index);
            var p = new Dictionary<string, string>();
            foreach (Match a in Regex.Matches(rest, "(\\w+)\\s*=\\s*(?:\"([^\"]*)\"|([^,\\s]*))"))
                p[a.Groups[1].Value] = a.Groups[2].Success ? a.Groups[2].Value : a.Groups[3].Value;
            string err = "ack " + (obj == "" ? verb : obj) + " $status=ERR";

            lock (Model)
            try
            {
                if (!c.LoggedIn && !(target == "cc" && (verb == "login" || verb == "ping" || rest == "server_caps")))
                    return err;
                if (target == "cc")
                    return System(c, verb, rest, p) ?? err;
                if (target.StartsWith("config"))
                    return Config(verb, obj, index) ?? "ack config $status=ERR";
                if (verb == "select" && target == "studio")
                {
                    Studio found = Model.Studios.FirstOrDefault(s => p.ContainsKey("id") && s.Id.ToString() == p["id"]);
                    if (found == null) return err;
                    c.Studio = found;
                    return found.StudioEvent();
                }
                if (c.Studio == null) return err;
                if (target == "studio") return StudioCommand(c, c.Studio, verb, rest, p) ?? err;
                if (target == "studio.book") return BookCommand(c.Studio, verb, obj, index, rest, p) ?? err;
                if (target == "studio.line" && index == 0 && verb == "take") return TakeNext(c, c.Studio) ?? "ack studio $status=ERR";
                if (target == "studio.line") return LineCommand(c, c.Studio, verb, index, p) ?? err;
                return err;
            }
            catch (Exception) { return err; }   // malformed command
        }

        string System(Client c, string verb, string rest, Dictionary<string, string> p)
        {
            switch (verb + " " + rest.Split(' ', '=')[0])
            {
                case "get server_caps": return "indi cc server_caps=\"i\"";
                case "get server_version": return string.Format("indi cc server_version=\"{0}\"", Version);
                case "get uid": return string.Format("indi cc uid=\"{0}\"", Mac);
                case "get studio_list": return "indi cc studio_list=" + Model.StudioList();
                case "get show_list": return "indi cc show_list=" + Model.ShowList();
                case "ping ": return "pong cc";
                case "set mode": c.Mode = p["mode"]; return "ack cc $status=OK";
            }
            if (verb != "login") return null;
            c.LoggedIn = !string.IsNullOrEmpty(Get(p, "user")) && Get(p, "password") == Password;
            return "ack cc logged=" + Studio.Bool(c.LoggedIn);
        }

        string Config(string verb, string obj, int index)
        {
            if (verb != "del") return null;
            if (obj.StartsWith("config.show#"))
            {
                Show show = Model.Shows.FirstOrDefault(s => s.Id == index);
                if (show == null || Model.Studios.Any(s => s.Show == show)) return null;   // a show in use stays
                Model.Shows.Remove(show);
            }
            else if (Model.Studios.RemoveAll(s => s.Id == index) == 0) return null;
            return "ack config $status=OK";
        }

        string StudioCommand(Client c, Studio s, string verb, string rest, Dictionary<string, string> p)
        {
            switch (verb + " " + rest.Split(' ', '=')[0])
            {
                case "get show_list": return "indi studio show_list=" + Model.ShowList();
                case "get line_list": return "indi studio line_list=" + s.LineList();
                case "get hybrid_list": return "indi studio hybrid_list=" + s.HybridList();
                case "select_show id":
                    Show show = Model.Shows.FirstOrDefault(x => x.Id.ToString() == p["id"]);
                    if (show == null || s.Lines.Any(l => l.HasCall)) return null;   // no show change during calls
                    s.SelectShow(show);
                    return Notify(s, s.StudioEvent(), c);
                case "busy_all state":
                    s.BusyAll = p["state"] == "TRUE";
                    return Notify(s, "event studio busy_all=" + Studio.Bool(s.BusyAll), c);
                case "im message":
                    Notify(s, string.Format("event studio im from=\"{0}\", message=\"{1}\"", Get(p, "from"), Get(p, "message")), c);
                    return "ack studio $status=OK";
                case "drop hybrid":
                    int n = Array.FindIndex(s.Lines, l => l.State == "ON_AIR" && l.Hybrid.ToString() == p["hybrid"]) + 1;
                    return n == 0 ? null : LineCommand(c, s, "drop", n, p);
            }
            return null;
        }

        string BookCommand(Studio s, string verb, string obj, int index, string rest, Dictionary<string, string> p)
        {
            BookEntry entry = s.Book.FirstOrDefault(b => b.Id == index);
            switch (verb)
            {
                case "get":
                    if (rest == "list")
                        return string.Format("indi studio.book range=[1,{0}], list=[{1}]", s.Book.Count,
                            string.Join(",", s.Book.Select(b => string.Format("[{0},\"{1}\",\"{2}\"]", b.Id, b.Name, b.Number))));
                    return entry == null || rest != "type" ? null : string.Format("indi {0} type={1}", obj, entry.Type);
                case "add":
                    entry = new BookEntry { Id = s.Book.Select(b => b.Id).DefaultIfEmpty().Max() + 1 };
                    s.Book.Add(entry);
                    break;
                case "set":
                    if (entry == null) return null;
                    break;
                case "del":
                    if (!s.Book.Remove(entry)) return null;
                    return "ack studio.book $status=OK";
                default:
                    return null;
            }
            string type = Get(p, "type", entry.Type ?? "h");
            entry.Type = type == "B" ? "B" : type.ToLowerInvariant();   // sent as H/A/B, read back as h/a/B
            entry.Name = Get(p, "name", entry.Name);
            entry.Number = Get(p, "number", entry.Number);
            return "ack studio.book#" + entry.Id + " $status=OK";
        }

        string LineCommand(Client c, Studio s, string verb, int n, Dictionary<string, string> p)
        {
            Line l = s.GetLine(n);
            if (l == null) return null;
            switch (verb)
            {
                case "ring":   // operator: a caller rings in on an idle line
                    if (l.State != "IDLE" || s.BusyAll || Get(p, "number") == "") return null;
                    l.State = l.CallState = "RINGING_IN";
                    l.Direction = "IN";
                    l.Remote = p["number"];
                    l.CallerId = Get(p, "caller_id");
                    break;
                case "answer":   // operator: the far end picks up an outgoing call
                    if (l.CallState != "RINGING_OUT") return null;
                    l.CallState = "ESTABLISHED";
                    break;
                case "hangup":   // operator: the far end hangs up
                case "drop":
                case "xfer":
                    if (verb != "drop" && !l.HasCall) return null;
                    l.Clear();
                    break;
                case "seize":
                    if (l.State != "IDLE") return null;
                    l.State = "SEIZED";
                    break;
                case "hold":
                    if (!l.HasCall) return null;
                    l.State = Get(p, "ready") == "TRUE" ? "ON_HOLD_READY" : "ON_HOLD";
                    l.CallState = "ESTABLISHED";
                    l.Hybrid = 0;
                    break;
                case "take":
                    if (!Take(c, s, n, p)) return null;
                    if (l.HasCall) l.CallState = "ESTABLISHED";
                    break;
                case "call":
                    if (l.HasCall || Get(p, "number") == "" || !Take(c, s, n, p)) return null;
                    l.Direction = "OUT";
                    l.Remote = p["number"];
                    l.CallerId = "";
                    l.CallState = "RINGING_OUT";
                    break;
                case "lock":
                case "unlock":
                    l.Locked = verb == "lock";
                    break;
                case "set":
                    l.Comment = Get(p, "comment", l.Comment);
                    l.CallerId = Get(p, "caller_id", l.CallerId);
                    break;
                case "raise":   // this line is taken next
                    s.NextLine = n;
                    return Notify(s, "event studio next line=" + n, c);
                case "dtmf":
                    return l.HasCall && Get(p, "keys") != "" ? "ack studio.line#" + n + " $status=OK" : null;
                default:
                    return null;
            }
            return Notify(s, LineEvent(s, n), c);
        }

        /// <summary>The line's event, after calling the softphone when the line has just gone on the master handset, or hanging it up when the line has left it.</summary>
        string LineEvent(Studio s, int n)
        {
            Line l = s.GetLine(n);
            bool onSoftphone = Softphone != null && l.State == "ON_HANDSET" && l.OwnerIp == "";
            if (onSoftphone && l.Sip == null) l.Sip = new SipCall(Address, Softphone, n);
            if (!onSoftphone && l.Sip != null) { l.Sip.Bye(); l.Sip = null; }
            return s.LineEvent(n);
        }

        /// <summary>Puts line n on a handset (handset=TRUE, ip=..), on the master handset (hybrid=0) or on a hybrid (hybrid=H); a call already on that hybrid or master handset goes on hold.</summary>
        bool Take(Client c, Studio s, int n, Dictionary<string, string> p)
        {
            Line l = s.GetLine(n);
            if (Get(p, "handset") == "TRUE")
            {
                l.State = "ON_HANDSET";
                l.OwnerIp = Get(p, "ip");
                l.Hybrid = 0;
                return true;
            }
            int hybrid;
            if (!int.TryParse(Get(p, "hybrid"), out hybrid) || hybrid < 0 || hybrid > s.Hybrids) return false;
            string state = hybrid == 0 ? "ON_HANDSET" : "ON_AIR";
            for (int i = 1; i <= s.Lines.Length; i++)
            {
                Line other = s.Lines[i - 1];
                if (i == n || other.Hybrid != hybrid || other.State != state || other.OwnerIp != "") continue;
                other.State = "ON_HOLD";
                other.Hybrid = 0;
                Notify(s, LineEvent(s, i), null);
            }
            l.State = state;
            l.Hybrid = hybrid;
            l.OwnerIp = "";
            return true;
        }

        /// <summary>take studio.line: the raised line, else the first ready-on-hold, else the first ringing line goes to a free hybrid (else hybrid 1).</summary>
        string TakeNext(Client c, Studio s)
        {
            Line raised = s.GetLine(s.NextLine);
            int n = raised != null && (raised.State == "ON_HOLD_READY" || raised.State == "RINGING_IN") ? s.NextLine
                : Array.FindIndex(s.Lines, l => l.State == "ON_HOLD_READY") + 1;
            if (n == 0) n = Array.FindIndex(s.Lines, l => l.State == "RINGING_IN") + 1;
            if (n == 0) return null;
            int hybrid = Enumerable.Range(1, s.Hybrids).FirstOrDefault(h => !s.Lines.Any(l => l.State == "ON_AIR" && l.Hybrid == h));
            LineCommand(null, s, "take", n, new Dictionary<string, string> { { "hybrid", Math.Max(hybrid, 1).ToString() } });
            s.NextLine = 0;
            return Notify(s, "event studio next line=" + n, c);
        }

        /// <summary>Sends an event to the studio's other clients and returns it as the reply for the sender.</summary>
        string Notify(Studio s, string ev, Client sender)
        {
            foreach (var other in _clients.Where(x => x.Studio == s && x != sender).ToList())
            {
                try { other.Send(ev); } catch (IOException) { } catch (ObjectDisposedException) { }
            }
            return ev;
        }

        static string Get(Dictionary<string, string> p, string key, string otherwise = "")
        {
            string value;
            return p.TryGetValue(key, out value) ? value : otherwise;
        }
    }
}
