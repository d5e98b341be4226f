// Stands in for an Axia/Telos Livewire GPIO node (GPIO commands and reports on TCP) and its Livewire source
// advertisement (UDP), as 002's AxiaAudioDriver and LivewireAdvertismentClient talk to them.
//
//   mono Axia.exe [port] [--gpio 1-16,101] [--source 101:Studio A]... [--advert-to 239.192.255.3] [--udp 4000]
//
// port: TCP port on 127.0.0.1 (default 93). --gpio: the node's GPIO port numbers (default 1-16), each with five
// GPI and five GPO pins, all high at start. --source (repeatable) channel:name: a Livewire source to advertise;
// with any, a full advert and then a short one every 20 s go to <advert-to>:4001 (default the Livewire multicast
// group; 127.0.0.1 reaches a LivewireAdvertismentClient on this host) from 127.0.0.1:<udp> (default 4000; pick
// another port when XScreen runs on this host, as it holds 4000).
// Setting pins: each line on stdin is applied as the node's own wiring would, in the command syntax:
// "GPI 2 xLxxx" pulls input pin 1 of port 2 low, "GPO 101 Lxxxx" output pin 0 of port 101 (H high, L low,
// x unchanged); every client that subscribed with ADD GPI / ADD GPO gets the change.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading;

namespace AxiaStandIn
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = 93, udp = 4000;
            var gpio = new List<int>();
            var sources = new Dictionary<int, string>();
            var advertTo = LivewireAdvertiser.MulticastGroup;
            for (int i = 0; i < args.Length; i++)
            {
                switch (args[i])
                {
                    case "--gpio": gpio.AddRange(ParseRanges(args[++i])); break;
                    case "--source": var s = args[++i].Split(new[] { ':' }, 2); sources[int.Parse(s[0])] = s[1]; break;
                    case "--advert-to": advertTo = IPAddress.Parse(args[++i]); break;
                    case "--udp": udp = int.Parse(args[++i]); break;
                    default: port = int.Parse(args[i]); break;
                }
            }
            var node = new GpioNode(IPAddress.Loopback, port, gpio.Count > 0 ? gpio : Enumerable.Range(1, 16));
            Console.WriteLine("GPIO node on 127.0.0.1:{0}", node.Port);
            if (sources.Count > 0) new LivewireAdvertiser(advertTo, udp, "Axia stand-in", sources);
            string line;
            while ((line = Console.ReadLine()) != null) node.Apply(line);
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>"1-16,101" gives 1 to 16 and 101.</summary>
        static IEnumerable<int> ParseRanges(string text)
        {
            foreach (var part in text.Split(','))
            {
                var ends = part.Split('-').Select(int.Parse).ToArray();
                for (int n = ends[0]; n <= ends[ends.Length - 1]; n++) yield return n;
            }
        }
    }
}
