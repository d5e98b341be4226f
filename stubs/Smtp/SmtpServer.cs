// Stand-in for the mail server named by the ini's [smtp] server, to which FormCallDetails (010) sends
// the prize e-mail and Tools > Send logs (VelroTo.Common's Zip.ShowEmailDialog) the zipped logs, with System.Net.Mail.SmtpClient (port 25, no TLS, no login). A minimal SMTP
// receiver (RFC 5321: HELO/EHLO, MAIL, RCPT, DATA, RSET, NOOP, QUIT) that writes each message it
// receives to FOLDER as NNNN.eml: the envelope as Return-Path/X-Envelope-To lines, then the data as sent.
// `mono Smtp.exe ADDRESS PORT FOLDER`, e.g. `mono Smtp.exe 127.0.0.7 25 /tmp/mail` with [smtp] server=127.0.0.7
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SmtpStandIn
{
    public class SmtpServer
    {
        readonly TcpListener _listener;
        readonly string _folder;
        int _count;

        public SmtpServer(string address, int port, string folder)
        {
            _listener = new TcpListener(IPAddress.Parse(address), port);
            _folder = folder;
            Directory.CreateDirectory(folder);
        }

        public int Port => ((IPEndPoint)_listener.LocalEndpoint).Port;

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
                string host = Dns.GetHostName(), from = null;
                var to = new List<string>();
                writer.WriteLine("220 " + host + " ESMTP stand-in ready");
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    string verb = (line.Length >= 4 ? line.Substring(0, 4) : line).ToUpperInvariant();
                    string arg = line.Length > 4 ? line.Substring(4).Trim() : "";
                    if (verb == "HELO" || verb == "EHLO") { from = null; to.Clear(); writer.WriteLine("250 " + host + " greets " + arg); }
                    else if (verb == "MAIL" && arg.StartsWith("FROM:", StringComparison.OrdinalIgnoreCase)) { from = Address(arg.Substring(5)); to.Clear(); writer.WriteLine("250 OK"); }
                    else if (verb == "RCPT" && arg.StartsWith("TO:", StringComparison.OrdinalIgnoreCase))
                    {
                        if (from == null) writer.WriteLine("503 MAIL first");
                        else { to.Add(Address(arg.Substring(3))); writer.WriteLine("250 OK"); }
                    }
                    else if (verb == "DATA")
                    {
                        if (to.Count == 0) { writer.WriteLine("503 RCPT first"); continue; }
                        writer.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                        var data = new StringBuilder();
                        while ((line = reader.ReadLine()) != null && line != ".")
                            data.Append(line.StartsWith(".") ? line.Substring(1) : line).Append("\r\n");
                        if (line == null) return;
                        string file = Path.Combine(_folder, Interlocked.Increment(ref _count).ToString("0000") + ".eml");
                        File.WriteAllText(file, "Return-Path: <" + from + ">\r\nX-Envelope-To: " + string.Join(", ", to) + "\r\n" + data, Encoding.ASCII);
                        Console.WriteLine("message from {0} to {1} -> {2}", from, string.Join(", ", to), file);
                        from = null; to.Clear();
                        writer.WriteLine("250 OK queued as " + Path.GetFileNameWithoutExtension(file));
                    }
                    else if (verb == "RSET") { from = null; to.Clear(); writer.WriteLine("250 OK"); }
                    else if (verb == "NOOP") writer.WriteLine("250 OK");
                    else if (verb == "QUIT") { writer.WriteLine("221 Bye"); return; }
                    else writer.WriteLine("502 Command not implemented");
                }
            }
        }

        static string Address(string path) => path.Trim().Split(' ')[0].Trim('<', '>');
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            if (args.Length != 3) { Console.Error.WriteLine("usage: Smtp.exe ADDRESS PORT FOLDER"); Environment.Exit(2); }
            var server = new SmtpServer(args[0], int.Parse(args[1]), args[2]);
            server.Start();
            Console.WriteLine("SMTP stand-in on {0}:{1}, messages to {2}", args[0], server.Port, args[2]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
