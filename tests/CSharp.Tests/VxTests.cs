using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using VelroTo.VX;
using Xunit;

namespace CSharp.Tests
{
    public class VxTests
    {
        // A VX server that answers each request line by its $trxi transaction id.
        static Task Serve(TcpListener listener)
        {
            return Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                using (var reader = new StreamReader(client.GetStream(), Encoding.ASCII))
                {
                    var writer = new StreamWriter(client.GetStream(), Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        string trxi = line.Substring(line.IndexOf("$trxi="));
                        if (line.StartsWith("get cc server_caps")) writer.WriteLine("indi cc server_caps=\"i\" " + trxi);
                        else if (line.StartsWith("login cc")) writer.WriteLine("ack cc logged=TRUE " + trxi);
                        else if (line.StartsWith("get cc server_version")) writer.WriteLine("indi cc server_version=\"4.2\" " + trxi);
                        else if (line.StartsWith("ping cc")) writer.WriteLine("pong cc " + trxi);
                        else writer.WriteLine("ack config $status=ERR " + trxi);
                    }
                }
            });
        }

        [Fact]
        public void VxSystem_LogsInAndMatchesRepliesByTransaction()
        {
            var address = IPAddress.Parse("127.0.0.33");
            var listener = new TcpListener(address, VxTcpClient.VX_SERVER_PORT);
            listener.Start();
            var server = Serve(listener);
            using (var vx = new VxSystem(address, "user", "secret"))
            {
                Assert.Equal("4.2", vx.GetServerVersion());
                Assert.Throws<VxResponseException>(() => vx.DeleteShow(3));
            }
            server.Wait(5000);
            listener.Stop();
        }
    }
}
