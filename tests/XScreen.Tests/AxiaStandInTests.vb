Imports System.ComponentModel
Imports System.Net
Imports System.Threading
Imports AxiaStandIn
Imports VelroTo.Axia

' 002 VelroTo.Axia against the Axia stand-in (stubs/Axia), started in-process on 127.0.0.1.
<Collection("LicenseManager")>
Public Class AxiaStandInTests

    Private Class KeyContext
        Inherits LicenseContext
        Public Overrides Function GetSavedLicenseKey(type As Type, resourceAssembly As Reflection.Assembly) As String
            Return If(type Is GetType(AxiaAudioDriver) OrElse type Is GetType(LivewireAdvertismentClient), "test key", Nothing)
        End Function
    End Class

    Private Shared Function Licensed(Of T)(create As Func(Of T)) As T
        Dim saved As LicenseContext = LicenseManager.CurrentContext
        LicenseManager.CurrentContext = New KeyContext()
        Try
            Return create()
        Finally
            LicenseManager.CurrentContext = saved
        End Try
    End Function

    <Fact>
    Public Sub GpoCommandSetsNodePinAndGpiChangeReachesDriver()
        Using node As New GpioNode(IPAddress.Loopback, 0, Enumerable.Range(1, 16).Concat({101}))
            Using driver As AxiaAudioDriver = Licensed(Function() New AxiaAudioDriver(New IPEndPoint(IPAddress.Loopback, node.Port)))
                Dim gpo As New Events(), gpi As New Events()
                AddHandler driver.GpoStateChange, Sub(s, e) gpo.Add(e)
                AddHandler driver.GpiStateChange, Sub(s, e) gpi.Add(e)

                ' A Livewire channel number as port (an Element's GPIO), above the driver's former limit of 16.
                driver.SetGpo(101, 0, AxiaGpio.GpioState.Low)
                Dim changed As AxiaGpioStateChangeEventArgs = gpo.Take()
                Assert.Equal({101, 0}, {changed.GpioNumber, changed.Pin})
                Assert.Equal(AxiaGpio.GpioState.Low, changed.State)
                Assert.Equal("lhhhh", node.State("GPO", 101))

                node.Apply("GPI 2 xLxxx")
                changed = gpi.Take()
                Assert.Equal({2, 1}, {changed.GpioNumber, changed.Pin})
                Assert.Equal(AxiaGpio.GpioState.Low, changed.State)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AdvertisedSourcesAppearInTheClient()
        Using client As LivewireAdvertismentClient = Licensed(Function() New LivewireAdvertismentClient(LivewireAdvertismentClient.MulticastAddress))
            Dim changed As New ManualResetEventSlim()
            AddHandler client.SourceAllocationChanged, Sub(s, e) changed.Set()
            Using node As New LivewireAdvertiser(IPAddress.Loopback, 0, "Studio", New Dictionary(Of Integer, String) From {{101, "Caller 1"}, {102, "Caller 2"}})
                Assert.True(changed.Wait(5000))
                Dim terminal As VelroTo.Axia.LivewireTerminal = client.Terminals.Values.Single()
                Assert.Equal("Studio", terminal.TerminalName)
                Assert.Equal({"101 Caller 1 239.192.0.101", "102 Caller 2 239.192.0.102"},
                             terminal.Sources.Values.Select(Function(src) $"{src.PrimarySourceId} {src.SourceName} {src.SourceAddress}").OrderBy(Function(x) x).ToArray())

                ' A new version split over two packets, the second lost: the next whole advert still applies.
                node.Rename(101, "Caller 1b")
                node.SendFull(2, 101)
                node.SendFull(2)
                Assert.True(SpinWait.SpinUntil(Function() terminal.Sources.Values.Any(Function(src) src.SourceName = "Caller 1b"), 5000))
            End Using
        End Using
    End Sub

    ''' <summary>Driver events, waited for up to 5 s each.</summary>
    Private Class Events
        Inherits Concurrent.BlockingCollection(Of AxiaGpioStateChangeEventArgs)
        Public Shadows Function Take() As AxiaGpioStateChangeEventArgs
            Dim e As AxiaGpioStateChangeEventArgs = Nothing
            Assert.True(TryTake(e, 5000))
            Return e
        End Function
    End Class

End Class
