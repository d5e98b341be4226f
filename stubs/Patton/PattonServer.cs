// Stand-in for a Patton SmartNode FXO gateway's telnet command line, as DialogPattonConfig (010) drives
// it: "login: " / "password: " ("Authentication failed!"; after 3 failures "Lockout for N seconds"),
// the prompt "<address>>" (the address the client connected to), "enable" -> "<address>#",
// "configure" -> "<address>(cfg)#" where each line is added to the running configuration,
// "show version", "show port fxo" (the ports' states worked out from the configuration),
// "show running-config"/"show startup-config", "copy running-config startup-config" and "reload"
// ("Press 'yes' to restart, 'no' to cancel : "; yes reloads the startup configuration and hangs up).
// Like the device's line editor, the command line takes CR and LF each as Enter, so a line sent with
// CR LF is followed by an empty line and a second prompt (the dialog relies on it); the login and
// the restart question skip that LF. The configuration is kept in memory. No echo and no telnet
// option negotiation.
// `mono Patton.exe ADDRESS PORT [USER [PASSWORD]]` (the dialog connects to port 23; default user
// "administrator" with an empty password).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace PattonStandIn
{
    public class PattonServer
    {
        public const string ProductName = "SN4114/JO/EUI", SoftwareVersion = "R6.2 2014-01-10 H323 SIP FXS FXO";
        public const int FxoPorts = 4, MaxFailures = 3, LockoutSeconds = 60;
        readonly TcpListener _listener;
        readonly string _user, _password;
        readonly object _lock = new object();
        int _failures;
        DateTime _lockedUntil;

        public List<string> RunningConfig { get; private set; } = new List<string>();
        public List<string> StartupConfig { get; private set; } = new List<string>();

        public PattonServer(string address, int port, string user = "administrator", string password = "")
        {
            _listener = new TcpListener(IPAddress.Parse(address), port);
            _user = user;
            _password = password;
        }

        public void Start()
        {
            _listener.Start();
            new Thread(() =>
            {
                try { while (true) { var c = _listener.AcceptTcpClient(); new Thread(() => Session(c)) { IsBackground = true }.Start(); } }
                catch (SocketException) { }   // stopped
            }) { IsBackground = true }.Start();
        }

        public void Stop() => _listener.Stop();

        void Session(TcpClient client)
        {
            using (client)
            {
                var stream = client.GetStream();
                var reader = new StreamReader(stream, Encoding.ASCII);
                var writer = new StreamWriter(stream, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
                string host = ((IPEndPoint)client.Client.LocalEndPoint).Address.ToString();
                try
                {
                    if (!Login(reader, writer)) return;
                    string mode = ">";   // ">" user, "#" enable, "(cfg)#" configure
                    while (true)
                    {
                        writer.Write("\r\n" + host + mode);
                        string line = ReadLine(reader, out _);
                        if (line == null) return;
                        string cmd = line.Trim();
                        if (cmd.Length == 0) continue;
                        lock (_lock)
                        {
                            if (mode == "(cfg)#" && cmd != "exit" && cmd != "end" && !cmd.StartsWith("copy ") && !cmd.StartsWith("show ") && cmd != "reload")
                                RunningConfig.Add(line.TrimEnd());
                            else if (cmd == "enable" && mode == ">") mode = "#";
                            else if (cmd == "configure" && mode == "#") mode = "(cfg)#";
                            else if (cmd == "exit" || cmd == "end") { if (mode == "(cfg)#") mode = "#"; else if (cmd == "exit") return; }
                            else if (cmd == "show version") ShowVersion(writer);
                            else if (cmd == "show port fxo") ShowPorts(writer);
                            else if (cmd == "show running-config" && mode != ">") Print(writer, RunningConfig);
                            else if (cmd == "show startup-config" && mode != ">") Print(writer, StartupConfig);
                            else if (cmd == "copy running-config startup-config" && mode != ">") StartupConfig = new List<string>(RunningConfig);
                            else if (cmd == "reload" && mode != ">")
                            {
                                writer.Write("\r\nPress 'yes' to restart, 'no' to cancel : ");
                                if ((ReadAnswer(reader) ?? "").Trim() != "yes") continue;
                                RunningConfig = new List<string>(StartupConfig);
                                writer.WriteLine("\r\nSystem going down for restart");
                                return;
                            }
                            else writer.Write("\r\n% Unknown command or invalid input: " + cmd + "\r\n");
                        }
                    }
                }
                catch (IOException) { }   // client went away
            }
        }

        bool Login(StreamReader reader, StreamWriter writer)
        {
            for (int attempt = 0; attempt < MaxFailures; attempt++)
            {
                lock (_lock)
                    if (DateTime.UtcNow < _lockedUntil)
                    {
                        writer.WriteLine("\r\nLockout for " + (int)Math.Ceiling((_lockedUntil - DateTime.UtcNow).TotalSeconds) + " seconds");
                        return false;
                    }
                writer.Write("\r\nlogin: ");
                string user = ReadAnswer(reader);
                writer.Write("password: ");
                string password = ReadAnswer(reader);
                if (user == null || password == null) return false;
                lock (_lock)
                {
                    if (user.Trim() == _user && password == _password) { _failures = 0; return true; }
                    writer.WriteLine("\r\nAuthentication failed!");
                    if (++_failures >= MaxFailures) { _failures = 0; _lockedUntil = DateTime.UtcNow.AddSeconds(LockoutSeconds); }
                }
            }
            return false;
        }

        // A line ended by CR or by LF (null when the client has gone).
        static string ReadLine(StreamReader reader, out char end)
        {
            var sb = new StringBuilder();
            for (int c; (c = reader.Read()) >= 0; sb.Append((char)c))
                if (c == '\r' || c == '\n') { end = (char)c; return sb.ToString(); }
            end = '\0';
            return null;
        }

        // The answer to a question: the LF left over from the previous CR LF is skipped.
        static string ReadAnswer(StreamReader reader)
        {
            string line;
            char end;
            do line = ReadLine(reader, out end); while (line == "" && end == '\n');
            return line;
        }

        void ShowVersion(StreamWriter w)
        {
            w.Write("\r\n\r\nProductname      : " + ProductName + "\r\nSoftware Version : " + SoftwareVersion + "\r\n");
        }

        // Each port's block: "port fxo 0 N" in the configuration, its indented lines after it.
        // "shutdown" blocks the port; "<setting> <value>" lines set the values shown.
        void ShowPorts(StreamWriter w)
        {
            string[] settings = { "encapsulation", "bind interface", "use profile fxo", "impedance", "caller-id-format", "ring-number on-caller-id" };
            var sb = new StringBuilder("\r\n");
            for (int port = 0; port < FxoPorts; port++)
            {
                bool shutdown = false;
                var values = settings.ToDictionary(s => s, s => s == "use profile fxo" ? "default" : "");
                string context = null;
                foreach (string line in RunningConfig)
                {
                    if (!char.IsWhiteSpace(line[0])) { context = line.Trim(); continue; }
                    if (context != "port fxo 0 " + port) continue;
                    string t = line.Trim();
                    if (t == "shutdown" || t == "no shutdown") shutdown = t == "shutdown";
                    foreach (string s in settings) if (t.StartsWith(s + " ")) values[s] = t.Substring(s.Length + 1);
                }
                bool bound = values["bind interface"] != "";
                sb.Append("FXO 0 " + port + "\r\n--------\r\n");
                sb.Append(Field("Line State", shutdown ? "Disabled" : bound ? "Connected" : "Unbound"));
                sb.Append(Field("Administrative State", shutdown ? "Locked" : "Unlocked"));
                sb.Append(Field("State", shutdown ? "Blocked" : "Idle"));
                foreach (string s in settings) sb.Append(Field(char.ToUpper(s[0]) + s.Substring(1), values[s]));
                sb.Append("\r\n");
            }
            w.Write(sb.ToString());
        }

        static string Field(string label, string value) => ("    " + label + ":").PadRight(40) + value + "\r\n";

        static void Print(StreamWriter w, List<string> config) => w.Write("\r\n" + string.Concat(config.Select(l => l + "\r\n")));
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            if (args.Length < 2 || args.Length > 4) { Console.Error.WriteLine("usage: Patton.exe ADDRESS PORT [USER [PASSWORD]]"); Environment.Exit(2); }
            var server = args.Length == 2 ? new PattonServer(args[0], int.Parse(args[1]))
                : new PattonServer(args[0], int.Parse(args[1]), args[2], args.Length > 3 ? args[3] : "");
            server.Start();
            Console.WriteLine("Patton gateway stand-in on {0}:{1}", args[0], args[1]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
