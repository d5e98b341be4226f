// Stands in for the Telos VX studio server's telnet console (TCP 24: firmware banner, login, ipmac as
// 009_XScreen LicenseId*.vb / FirmwareCheck*.vb read them) and its Livewire routing list (TCP 93: SRC/DST
// as FormDevicesXScreen.vb reads it, each answer closed by END).
using System.IO;
using System.Linq;
using System.Text;

namespace VxServerStandIn
{
    class VxConsole
    {
        readonly VxServer _server;
        readonly Stream _stream;
        readonly bool _banner;
        bool _loggedIn;

        public VxConsole(VxServer server, Stream stream, bool banner)
        {
            _server = server;
            _stream = stream;
            _banner = banner;
        }

        void Send(string text)
        {
            byte[] data = Encoding.ASCII.GetBytes(text + "\r\n");
            _stream.Write(data, 0, data.Length);
        }

        public void Run()
        {
            // Firmware line: the checks skip 5 characters, e.g. "iQ6: V1.7.0," / "Hx6: V1.7.2," / "Nx12 V1.7.3,".
            string model = _server.ConsoleModel;
            if (_banner) Send(string.Format("{0}{1}V{2}, VX stand-in at {3}", model, model.Length < 4 ? ": " : " ", _server.Version, _server.Address));
            string line;
            while ((line = ReadLine()) != null)
            {
                string[] words = line.Trim().Split(' ');
                switch (words[0])
                {
                    case "login":
                        _loggedIn = words.Length > 1 && words[1] == "Telos";
                        Send(_loggedIn ? "Logged in with user rights." : "Login incorrect.");
                        break;
                    case "ipmac":
                        string mac = string.Join(":", Enumerable.Range(0, 6).Select(i => _server.Mac.Substring(i * 2, 2).ToLowerInvariant()));
                        Send(_loggedIn ? "Current MAC address is: " + mac : "Not logged in.");
                        break;
                    case "SRC":
                    case "DST":
                        int n = 0;
                        lock (_server.Model)
                            foreach (var s in _server.Model.Studios)
                                for (int h = 1; h <= s.Hybrids; h++)
                                    Send(words[0] == "SRC"
                                        ? string.Format("SRC {0} PSNM:\"{1} Hybrid {2}\" RTPE:1 RTPA:\"{3}\"", ++n, s.Name, h, Multicast(s.Channel(h, false)))
                                        : string.Format("DST {0} NAME:\"{1} Hybrid {2} air\" ADDR:\"{3}\"", ++n, s.Name, h, Multicast(s.Channel(h, true))));
                        Send("END");
                        break;
                    default:
                        if (line.Trim() != "") Send("Unknown command: " + words[0]);
                        break;
                }
            }
        }

        /// <summary>Livewire stream address of a channel: 239.192.hi.lo.</summary>
        static string Multicast(int channel)
        {
            return string.Format("239.192.{0}.{1}", channel >> 8, channel & 255);
        }

        /// <summary>Reads one line, dropping telnet commands (IAC, option and byte).</summary>
        string ReadLine()
        {
            var text = new StringBuilder();
            int b;
            while ((b = _stream.ReadByte()) >= 0)
            {
                if (b == 255) { int cmd = _stream.ReadByte(); if (cmd >= 251 && cmd <= 254) _stream.ReadByte(); continue; }
                if (b == '\n') return text.ToString().TrimEnd('\r');
                text.Append((char)b);
            }
            return text.Length > 0 ? text.ToString() : null;
        }
    }
}
