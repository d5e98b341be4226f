using System.Linq;
using GarriTor.SDP;
using Xunit;

namespace CSharp.Tests
{
    public class SdpTests
    {
        const string Offer =
            "v=0\r\n" +
            "o=- 20518 0 IN IP4 127.0.0.1\r\n" +
            "s=call\r\n" +
            "c=IN IP4 127.0.0.2\r\n" +
            "t=0 0\r\n" +
            "a=ptime:20\r\n" +
            "m=audio 49170 RTP/AVP 0 9 101\r\n" +
            "a=rtpmap:9 G722/8000\r\n" +
            "a=rtpmap:101 telephone-event/8000\r\n" +
            "a=sendrecv\r\n";

        [Fact]
        public void ParseKeepsSessionConnectionMediaAndItsAttributes()
        {
            var sdp = new SDPMessage();
            Assert.True(sdp.Parse(Offer));

            var connection = sdp.Fields.OfType<SDPConnection>().Single();
            Assert.Equal("127.0.0.2", connection.Address);
            Assert.Equal("IP4", connection.AddressType);
            Assert.Equal("call", sdp.Fields.OfType<SDPSession>().Single().Name);
            Assert.Equal("20", sdp.FindAttribute("ptime").KeyValue.Value);

            var audio = sdp.FindMedia("audio");
            Assert.Equal("49170", audio.Port);
            Assert.Equal(new[] { "0", "9", "101" }, audio.MediaFormats);
            // Media attributes belong to the media, not to the session.
            Assert.Null(sdp.FindAttribute("rtpmap"));
            Assert.Equal("G722/8000", audio.FindRtpMap("9").KeyValueList[0].Key);
            Assert.Equal(Offer, sdp.ToString());

            // A line of one letter is skipped, and the lines after it are still read.
            var skipped = new SDPMessage();
            Assert.True(skipped.Parse("v=0\r\na\r\ns=call\r\n"));
            Assert.Equal("call", skipped.Fields.OfType<SDPSession>().Single().Name);
        }

        [Fact]
        public void CreateBuildsSessionFieldsThenAudioMedia()
        {
            var text = SDPMessage.Create(false, true).ToString();
            var lines = text.Split(new[] { "\r\n" }, System.StringSplitOptions.RemoveEmptyEntries);

            Assert.Equal("v=0", lines[0]);
            Assert.StartsWith("o=- ", lines[1]);
            Assert.EndsWith(" 1 IN IP4 127.0.0.1", lines[1]);
            Assert.Equal(new[] { "c=IN IP4 0.0.0.0", "t=0 0", "a=control:*", "a=range:npt=0-", "m=audio 0 RTP/AVP 97" }, lines.Skip(2));
            Assert.Null(SDPMessage.Create(false, false).FindMedia("audio"));
        }
    }
}
