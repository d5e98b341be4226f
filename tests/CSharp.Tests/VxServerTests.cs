using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Net;
using System.Threading;
using VelroTo.VX;
using VxServerStandIn;
using Xunit;
using LineState = VelroTo.VX.VxStudioLineStateChangedEventArgs.VxLineState;

namespace CSharp.Tests
{
    // 003's VxSystem / VxStudio against the VX stand-in (stubs/VxServer), run in this process.
    public class VxServerTests
    {
        static VxServer Start(string ip)
        {
            var server = new VxServer(IPAddress.Parse(ip)) { Password = "pw" };
            server.Start();
            return server;
        }

        [Fact]
        public void VxSystem_LogsIn_ListsStudiosAndShows_RejectsWrongPassword()
        {
            using (var server = Start("127.0.0.61"))
            {
                using (var vx = new VxSystem(server.Address, "user", "pw"))
                {
                    Assert.Equal(new[] { "Studio A", "Studio B" }, vx.GetStudioList().Values);
                    Assert.Equal("Drive", vx.GetShowList()["2"]);
                    Assert.Equal("2.3.4", vx.GetServerVersion());
                    Assert.Equal("00-A0-1D-00-00-3D", vx.GetMacAddress('-'));
                    Assert.Throws<VxResponseException>(() => vx.DeleteShow(3));
                }
                Assert.Throws<VXConnectionFailedException>(() => new VxSystem(server.Address, "user", "wrong"));
            }
        }

        [Fact]
        public void VxStudio_CallRingsIsTakenHeldAndDropped_SeenByOtherClient()
        {
            using (var server = Start("127.0.0.62"))
            using (var screener = new VxStudio(server.Address, "user", "pw", 1, "Screener", TimeSpan.FromSeconds(3)))
            using (var talent = new VxStudio(server.Address, "user", "pw", 1, "Talent", TimeSpan.FromSeconds(3)))
            {
                Assert.True(screener.Connect() && talent.Connect());
                Assert.True(SpinWait.SpinUntil(() => talent.CurrentStudioName == "Studio A", 3000));
                Assert.Equal("Drive", screener.GetShows()[2]);
                screener.SetShow(2);
                Assert.True(SpinWait.SpinUntil(() => talent.CurrentShowID == 2, 3000));
                Assert.Equal(6, talent.NumberOfLines);

                var seen = new BlockingCollection<VxStudioLineStateChangedEventArgs>();
                talent.OnLineStateChanged += (s, e) => seen.Add(e);
                Func<VxStudioLineStateChangedEventArgs> next = () => { VxStudioLineStateChangedEventArgs e; Assert.True(seen.TryTake(out e, 3000)); return e; };

                server.Execute("ring studio.line#3 number=\"5551234\", caller_id=\"Jane\"");
                var ring = next();
                Assert.Equal(new object[] { 3, LineState.RINGING_IN, "5551234", "Jane" }, new object[] { ring.Line, ring.LineState, ring.Remote, ring.CallerID });

                screener.TakeLine(3, 1);
                var onAir = next();
                Assert.Equal(new object[] { LineState.ON_AIR, VxStudioLineStateChangedEventArgs.VxCallState.ESTABLISHED, 1 }, new object[] { onAir.LineState, onAir.CallState, onAir.Hybrid });
                screener.HoldLine(3, true);
                Assert.Equal(LineState.ON_HOLD_READY, next().LineState);
                screener.DropLine(3);
                Assert.Equal(LineState.IDLE, next().LineState);
                Assert.All(screener.GetShowLines(), l => Assert.StartsWith("IDLE,IDLE", l));
            }
        }

        [Fact]
        public void VxStudio_AddressBookEntryKeepsItsType()
        {
            using (var server = Start("127.0.0.63"))
            using (var studio = new VxStudio(server.Address, "user", "pw", 2, "Screener", TimeSpan.FromSeconds(3)))
            {
                Assert.True(studio.Connect());
                studio.AddAddressBookEntry(new AddressBookEntry(0, "Bob", "666") { Level = AddressBookEntryType.a });
                var bob = studio.GetAddressBookList().Single(b => b.Name == "Bob");
                Assert.Equal(AddressBookEntryType.a, bob.Level);
                studio.DeleteAddressBookEntry(bob.Id);
                Assert.DoesNotContain(studio.GetAddressBookList(), b => b.Name == "Bob");
            }
        }
    }
}
