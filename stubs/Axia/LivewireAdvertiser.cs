// Stands in for the Livewire advertisement of an Axia/Telos node: RUDP packets (16-byte header, then a CMsg) carrying
// "NEST" adverts of its sources, laid out as 002's RUDPPacket.vb / CMsgPacket.vb read them and as
// LivewireAdvertismentClient.vb takes them: full (ADVT 1: TERM block and one Snnn block per source) and short
// (ADVT 2: TERM only). Sent to <advert-to>:4001 from 127.0.0.1:<udp>, which it also advertises as INIP/UDPC;
// a "READ" with ADVD 1 arriving there is answered with a full advert.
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
    public class LivewireAdvertiser : IDisposable
    {
        public static readonly IPAddress MulticastGroup = IPAddress.Parse("239.192.255.3");

        /// <summary>A nested CMsg, written with type tag 6.</summary>
        class CMsg
        {
            public byte[] Bytes;
        }

        readonly UdpClient _udp;
        readonly IPEndPoint _to;
        readonly string _name;
        readonly SortedDictionary<int, string> _sources;   // Livewire channel -> source name
        readonly Timer _timer;
        uint _seq;
        volatile bool _closed;

        public LivewireAdvertiser(IPAddress advertTo, int udpPort, string terminalName, IDictionary<int, string> sources)
        {
            _udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, udpPort));
            _to = new IPEndPoint(advertTo, 4001);
            _name = terminalName;
            _sources = new SortedDictionary<int, string>(sources);
            new Thread(Receive) { IsBackground = true }.Start();
            SendFull();
            _timer = new Timer(_ => SendShort(), null, 20000, 20000);   // a terminal lapses after 60 s unheard
        }

        public int Port => ((IPEndPoint)_udp.Client.LocalEndPoint).Port;

        /// <summary>A full advert of ADVV version; given channels, only their Snnn blocks go, as one packet of an advert split over several.</summary>
        public void SendFull(uint version = 1, params int[] channels)
        {
            var entries = new List<object> { "ADVT", (byte)1, "PVER", (ushort)2 };
            int i = 0;
            lock (_sources)
                foreach (var s in _sources)
                {
                    i++;
                    if (channels.Length > 0 && !channels.Contains(s.Key)) continue;
                    entries.AddRange(new object[] { string.Format("S{0:000}", i), Msg("INDI",
                        "PSNM", Terminated(s.Value, 16), "PSID", (uint)s.Key, "FAST", (byte)1,
                        "FSID", StreamAddress(s.Key), "BSID", 0u) });
                }
            entries.AddRange(new object[] { "TERM", Msg("INDI", Term(version).Concat(new object[] { "ATRN", Terminated(_name, 32) }).ToArray()) });
            Send(Msg("NEST", entries.ToArray()), _to);
        }

        public void Rename(int channel, string name)
        {
            lock (_sources) _sources[channel] = name;
        }

        public void SendShort() => Send(Msg("NEST", "ADVT", (byte)2, "PVER", (ushort)2, "TERM", Msg("INDI", Term())), _to);

        object[] Term(uint version = 1)
        {
            var ip = ((IPEndPoint)_udp.Client.LocalEndPoint).Address.GetAddressBytes();
            return new object[] { "HWID", (ushort)(ip[2] << 8 | ip[3]), "ADVV", version, "INIP", BigEndian(ip),
                "UDPC", (ushort)Port, "NUMS", (ushort)_sources.Count };
        }

        /// <summary>Livewire channel n streams to 239.192.(n / 256).(n % 256).</summary>
        static uint StreamAddress(int channel) => BigEndian(new byte[] { 239, 192, (byte)(channel >> 8), (byte)channel });

        static uint BigEndian(byte[] b) => (uint)(b[0] << 24 | b[1] << 16 | b[2] << 8 | b[3]);

        static byte[] Terminated(string text, int length)
        {
            var bytes = new byte[length];
            Encoding.ASCII.GetBytes(text, 0, Math.Min(text.Length, length - 1), bytes, 0);
            return bytes;
        }

        /// <summary>A CMsg: 4-char key, u16 count, then per entry a 4-char name, a type tag and the value, big-endian.</summary>
        static CMsg Msg(string key, params object[] entries)
        {
            var ms = new MemoryStream();
            ms.Write(Encoding.ASCII.GetBytes(key), 0, 4);
            Put(ms, (ulong)(entries.Length / 2), 2);
            for (int i = 0; i < entries.Length; i += 2)
            {
                ms.Write(Encoding.ASCII.GetBytes((string)entries[i]), 0, 4);
                switch (entries[i + 1])
                {
                    case byte b: ms.WriteByte(7); ms.WriteByte(b); break;
                    case ushort u: ms.WriteByte(8); Put(ms, u, 2); break;
                    case uint u: ms.WriteByte(1); Put(ms, u, 4); break;
                    case byte[] a: ms.WriteByte(3); Put(ms, (ulong)a.Length, 2); ms.Write(a, 0, a.Length); break;
                    case CMsg m: ms.WriteByte(6); Put(ms, (ulong)m.Bytes.Length, 2); ms.Write(m.Bytes, 0, m.Bytes.Length); break;
                }
            }
            return new CMsg { Bytes = ms.ToArray() };
        }

        static void Put(Stream s, ulong value, int size)
        {
            for (int i = size - 1; i >= 0; i--) s.WriteByte((byte)(value >> (8 * i)));
        }

        void Send(CMsg msg, IPEndPoint to)
        {
            var ms = new MemoryStream();
            ms.Write(new byte[] { 3, 0, 2, 7 }, 0, 4);   // RUDP layer, type, payload, version
            Put(ms, ++_seq, 4);
            Put(ms, 0, 8);                                // result port, lock id, lock tid
            ms.Write(msg.Bytes, 0, msg.Bytes.Length);
            try { _udp.Send(ms.ToArray(), (int)ms.Length, to); }
            catch (Exception ex) { Console.WriteLine("Livewire: sending to {0} - {1}", to, ex.Message); }
        }

        void Receive()
        {
            while (!_closed)
            {
                IPEndPoint from = null;
                byte[] data;
                try { data = _udp.Receive(ref from); } catch (Exception) { continue; }
                if (data.Length < 22) continue;
                var key = Encoding.ASCII.GetString(data, 16, 4);
                Console.WriteLine("Livewire: {0} from {1}", key, from);
                if (key == "READ" && TopValues(data, 20).TryGetValue("ADVD", out var advd) && advd == 1) SendFull();
            }
        }

        /// <summary>The numeric top-level entries of the CMsg whose count starts at offset.</summary>
        static Dictionary<string, ulong> TopValues(byte[] d, int p)
        {
            var values = new Dictionary<string, ulong>();
            int count = d[p] << 8 | d[p + 1];
            p += 2;
            for (int n = 0; n < count && p + 5 <= d.Length; n++)
            {
                var name = Encoding.ASCII.GetString(d, p, 4);
                int tag = d[p + 4], size = tag == 7 ? 1 : tag == 8 ? 2 : tag == 1 ? 4 : tag == 9 ? 8 : tag == 0 ? 0 : -1;
                p += 5;
                if (size < 0) { p += 2 + (d[p] << 8 | d[p + 1]); continue; }   // string, bytes, nested: length-prefixed
                ulong v = 0;
                for (int i = 0; i < size; i++) v = v << 8 | d[p + i];
                values[name] = v;
                p += size;
            }
            return values;
        }

        public void Dispose()
        {
            _closed = true;
            _timer.Dispose();
            _udp.Close();
        }
    }
}
