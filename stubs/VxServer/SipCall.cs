// Stands in for the Telos VX's SIP side toward a studio's master handset when that handset is a softphone
// (the program's VoipVxPhone): a line taken on hybrid 0 is called on the softphone with an INVITE whose SDP
// offers G.711 from the stand-in's own RTP port; a 200 OK is ACKed, and BYE ends the call when the line leaves
// the handset. Plain-text SIP over UDP.
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace VxServerStandIn
{
    public class SipCall
    {
        readonly UdpClient _sip, _rtp;
        readonly IPEndPoint _phone;
        readonly string _callId = Guid.NewGuid().ToString("N"), _from;
        string _to;

        public SipCall(IPAddress local, IPEndPoint phone, int line)
        {
            _phone = phone;
            _sip = new UdpClient(new IPEndPoint(local, 0));
            _rtp = new UdpClient(new IPEndPoint(local, 0));
            _from = string.Format("<sip:line{0}@{1}>;tag={2}", line, local, _callId.Substring(0, 8));
            _to = string.Format("<sip:softphone@{0}>", phone);
            string sdp = string.Format("v=0\r\no=- 1 1 IN IP4 {0}\r\ns=-\r\nc=IN IP4 {0}\r\nt=0 0\r\nm=audio {1} RTP/AVP 8 0\r\na=rtpmap:8 PCMA/8000\r\na=rtpmap:0 PCMU/8000\r\n",
                local, ((IPEndPoint)_rtp.Client.LocalEndPoint).Port);
            Send("INVITE", 1, sdp);
            new Thread(Receive) { IsBackground = true }.Start();
        }

        /// <summary>ACKs the answer to the INVITE (its To carries the phone's tag) until the call's sockets close.</summary>
        void Receive()
        {
            var from = new IPEndPoint(IPAddress.Any, 0);
            try
            {
                while (true)
                {
                    string message = Encoding.UTF8.GetString(_sip.Receive(ref from));
                    if (!message.StartsWith("SIP/2.0 2") || !message.Contains(" INVITE\r\n")) continue;
                    Match to = Regex.Match(message, @"^(?:To|t):\s*(.*?)\r$", RegexOptions.Multiline);
                    lock (this) if (to.Success) _to = to.Groups[1].Value;
                    Send("ACK", 1, "");
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        /// <summary>Ends the call; its sockets close a second later, after the phone's answer.</summary>
        public void Bye()
        {
            Send("BYE", 2, "");
            ThreadPool.QueueUserWorkItem(_ => { Thread.Sleep(1000); _sip.Close(); _rtp.Close(); });
        }

        void Send(string method, int cseq, string body)
        {
            string message;
            lock (this)
                message = string.Format("{0} sip:softphone@{1} SIP/2.0\r\nVia: SIP/2.0/UDP {2};branch=z9hG4bK{3}{4}\r\nFrom: {5}\r\nTo: {6}\r\nCall-ID: {3}\r\nCSeq: {4} {0}\r\nContact: <sip:vx@{2}>\r\n{7}Content-Length: {8}\r\n\r\n{9}",
                    method, _phone, _sip.Client.LocalEndPoint, _callId, cseq, _from, _to, body == "" ? "" : "Content-Type: application/sdp\r\n", body.Length, body);
            byte[] data = Encoding.UTF8.GetBytes(message);
            try { _sip.Send(data, data.Length, _phone); } catch (ObjectDisposedException) { }
        }
    }
}
