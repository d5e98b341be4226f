Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports VelroTo.Common.Settings
Imports VelroTo.VX
Imports VxServerStandIn
Imports XScreen.Core

''' <summary>
''' The master's VX call jobs through the program's own classes (009 CallProviderVx and its wrappers
''' over 003) against the VX stand-in (stubs/VxServer), each test on its own 127.0.0.110-129 address.
''' A test starts from where FormMain_Load is after CheckLicense: the lines and devices docks, then
''' RemotingServerVx, whose CallProviderVx picks studio, show and mode from the ini defaults.
''' </summary>
<Collection("XScreen.Core Globals")>
Public Class VxJobsTests

    Private Shared _Host As Integer = 109

    Private Shared Function NextAddress() As IPAddress
        Return IPAddress.Parse("127.0.0." & Interlocked.Increment(_Host))
    End Function

    ''' <summary>
    ''' The [xscreen] settings the provider connects with; the choices are those the stand-in offers
    ''' (Screener: the only mode in which the devices dock shows the hybrids, FormDevices.AddDevice).
    ''' </summary>
    Private Shared Sub Configure(address As IPAddress, password As String)
        TestSupport.Start()
        Dim settings As String() = {"address", address.ToString, "user", "user", "password", password,
            "defaultstudio", "Studio B", "promptstudio", "false", "defaultshow", "Drive", "promptshow", "false",
            "defaultmode", "Screener", "promptmode", "false", "outbounddialprefix", "9", "dialprefixcharlength", "4"}
        For i As Integer = 0 To settings.Length - 1 Step 2
            IniFile.SaveIniSetting(Globals.SettingsInifile, "xscreen", settings(i), settings(i + 1))
        Next
        ' What a valid licence leaves behind CheckLicense; ConfigureLocalIp's choice.
        Licensing.MaxLines = 12
        Licensing.BuddiesAllowed = 0
        Globals.SetLocalIp(IPAddress.Loopback)
    End Sub

    Private Class Master
        Public Server As VxServer
        Public Provider As CallProviderVx
        Public LinesDock As FormLines
        Public DevicesDock As FormDevices

        Public Function Line(number As Integer) As VirtualLine
            Return Provider.Lines.Values.Single(Function(l) l.LineNumber = number)
        End Function

        Public Function Device(hybrid As Integer) As VirtualDevice
            Return Provider.Devices.Values.Single(Function(d) d.OwnerIndex = hybrid)
        End Function

        ''' <summary>The stand-in's line in studio B.</summary>
        Public Function Vx(number As Integer) As VxServerStandIn.Line
            Return Server.Model.Studios(1).Lines(number - 1)
        End Function

        Public Function Ring(number As Integer) As String
            Return Server.Execute(String.Format("ring studio.line#{0} number=""555123{0}"", caller_id=""Jane""", number))
        End Function

        Public Sub WaitFor(condition As Func(Of Boolean), what As String)
            Dim deadline As Date = Now.AddSeconds(10)
            While Not condition() AndAlso Now < deadline
                Application.DoEvents()
                Thread.Sleep(10)
            End While
            Assert.True(condition(), what)
        End Sub

        Public Function OnDevice(line As VirtualLine, hybrid As Integer) As Boolean
            Return line.HasSession AndAlso Device(hybrid).HasSession(line.PhonecallSession.PhonecallSessionGuid)
        End Function

        ''' <summary>A caller rings in on the line and is answered to the hybrid.</summary>
        Public Function Answered(number As Integer, hybrid As Integer) As VirtualLine
            Dim l As VirtualLine = Line(number)
            Ring(number)
            WaitFor(Function() l.State = VirtualLine.LineState.ringing, "line " & number & " rings")
            Provider.Answer(Device(hybrid).GUID, l.GUID)
            WaitFor(Function() OnDevice(l, hybrid) AndAlso Vx(number).State = "ON_AIR", "line " & number & " on hybrid " & hybrid)
            Return l
        End Function
    End Class

    ''' <summary>Starts the stand-in and the master (as FormMain_Load and ServerLoadComplete join them), runs the test on a UI thread.</summary>
    Private Shared Sub WithMaster(test As Action(Of Master), ParamArray before As String())
        Dim address As IPAddress = NextAddress()
        Configure(address, "")
        Using server As New VxServer(address)
            server.Start()
            server.Execute("select studio id = 2")
            For Each command As String In before   ' the studio as the master finds it
                server.Execute(command)
            Next
            TestSupport.OnUiThread(
                Sub()
                    Dim bar As New DockableBarSolo()
                    Dim m As New Master With {.Server = server, .LinesDock = New FormLines(Nothing, Nothing, Nothing, Nothing, Nothing, bar),
                                              .DevicesDock = New FormDevicesXScreen(bar, Nothing, Nothing)}
                    m.Provider = CType(New RemotingServerVx(Nothing, 5050, Nothing).CallProvider, CallProviderVx)
                    Try
                        m.LinesDock.Show()
                        m.DevicesDock.Show()
                        m.LinesDock.CallProvider = m.Provider
                        m.DevicesDock.CallProvider = m.Provider
                        m.Provider.InitServerDevices()
                        m.Provider.CreateProviders()
                        test(m)
                    Finally
                        m.Provider.Close()
                        m.LinesDock.Dispose()
                        m.DevicesDock.Dispose()
                    End Try
                End Sub)
        End Using
    End Sub

    Private Shared Function Controls(Of T As Control)(root As Control) As IEnumerable(Of T)
        Return root.Controls.OfType(Of T)().Concat(root.Controls.Cast(Of Control)().SelectMany(Function(c) Controls(Of T)(c)))
    End Function

    <Fact>
    Public Sub Connect_ChoosesStudioShowAndMode_LinesAndDevicesAppear()
        WithMaster(
            Sub(m)
                Assert.Equal("Studio B / Drive", m.Provider.ProviderSpecificParameter)
                Assert.Equal(CallProvider.DeviceOperationMode.Screener, m.Provider.DeviceMode)
                Assert.Equal(6, Controls(Of VisualLine)(m.LinesDock).Count())
                Assert.True(m.Provider.Lines.Values.All(Function(l) l.Available AndAlso l.HasSession = (l.LineNumber = 3)))
                Assert.Equal(VirtualLine.LineState.ringing, m.Line(3).State)   ' the call already ringing, read from the line list
                Assert.Equal("5551233", m.Line(3).PhonecallSession.GetCLI)
                Assert.Equal({"Hybrid 1", "Hybrid 2"}, m.Provider.Devices.Values.Select(Function(d) d.DeviceName).OrderBy(Function(n) n))
                Assert.True(m.Provider.Devices.Values.All(Function(d) d.VisualDevice IsNot Nothing))

                ' The VX restarts: within seconds the master logs in again and hears a caller who
                ' rings in (and hangs up to try again) until it does.
                m.Server.Dispose()
                Using restarted As New VxServer(m.Server.Address)
                    restarted.Start()
                    restarted.Execute("select studio id = 2")
                    m.Server = restarted
                    Dim deadline As Date = Now.AddSeconds(10)
                    While m.Line(2).State <> VirtualLine.LineState.ringing AndAlso Now < deadline
                        restarted.Execute("hangup studio.line#2")
                        m.Ring(2)
                        For i As Integer = 1 To 50
                            Application.DoEvents()
                            Thread.Sleep(10)
                        Next
                    End While
                    Assert.Equal(VirtualLine.LineState.ringing, m.Line(2).State)
                End Using
            End Sub, "select_show studio id = 2", "ring studio.line#3 number=""5551233""")
    End Sub

    <Fact>
    Public Sub IncomingCall_RingsIsAnsweredHeldUnheldAndDroppedOnHold()
        WithMaster(
            Sub(m)
                Dim line As VirtualLine = m.Answered(2, 1)
                Assert.Equal("5551232", line.PhonecallSession.GetCLI)
                Assert.Equal(VirtualLine.LineState.active, line.State)

                m.Provider.HoldLine(line.GUID)
                m.WaitFor(Function() m.Vx(2).State = "ON_HOLD" AndAlso m.Device(1).PhonecallSessions.Count = 0, "held")
                Assert.Equal(VirtualLine.LineState.held, line.State)

                m.Provider.UnHold(m.Device(1).GUID, line.GUID)
                m.WaitFor(Function() m.OnDevice(line, 1) AndAlso m.Vx(2).State = "ON_AIR", "unheld")
                Assert.Equal(VirtualLine.LineState.active, line.State)

                m.Provider.HoldLine(line.GUID)   ' a held call is on no device
                m.WaitFor(Function() m.Vx(2).State = "ON_HOLD", "held again")
                m.Provider.DropCall(line.PhonecallSession.PhonecallSessionGuid)
                m.WaitFor(Function() Not line.HasSession AndAlso m.Vx(2).State = "IDLE", "dropped")
                Assert.Equal(0, m.Device(1).PhonecallSessions.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub LockCall_LocksAndUnlocks_LockedCallIsNotDropped()
        WithMaster(
            Sub(m)
                Dim line As VirtualLine = m.Answered(1, 2)
                Dim session As Guid = line.PhonecallSession.PhonecallSessionGuid
                m.Provider.LockCall(session)
                m.WaitFor(Function() line.State = VirtualLine.LineState.Locked AndAlso m.Vx(1).Locked, "locked")
                m.Provider.DropCall(session)
                m.Provider.LockCall(session)
                m.WaitFor(Function() line.State <> VirtualLine.LineState.Locked AndAlso Not m.Vx(1).Locked, "unlocked")
                Assert.Equal("ON_AIR", m.Vx(1).State)
            End Sub)
    End Sub

    <Fact>
    Public Sub DialOut_WithPrefix_ThenDtmf()
        WithMaster(
            Sub(m)
                Dim device As VirtualDevice = m.Device(2)
                Dim line As VirtualLine = m.Provider.GetFreeDialLine()
                device.Dial(line, "5550199", Nothing)   ' as FormMain.Dial does on DialogDial's OK
                m.WaitFor(Function() m.OnDevice(line, 2) AndAlso m.Vx(line.LineNumber).CallState = "RINGING_OUT", "dialling")
                Assert.Equal("95550199", m.Vx(line.LineNumber).Remote)
                Assert.Equal(VirtualLine.LineState.ringing, line.State)
                Assert.False(line.PhonecallSession.Received)

                m.Server.Execute("answer studio.line#" & line.LineNumber)
                m.WaitFor(Function() line.PhonecallSession.Established, "answered by the far end")

                Dim replies As New List(Of String)
                AddHandler m.Provider.VxStudio.VxStudio.OnDataReceived,
                    Sub(s, e)
                        SyncLock replies
                            replies.Add(e.Data)
                        End SyncLock
                    End Sub
                device.OnDTMF("5"c)   ' a key of DialogDtmf
                m.WaitFor(Function()
                              SyncLock replies
                                  Return replies.Contains("ack studio.line#" & line.LineNumber & " $status=OK")
                              End SyncLock
                          End Function, "DTMF accepted")
            End Sub)
    End Sub

    <Fact>
    Public Sub Transfer_AnswerNext_AndTakeNext()
        WithMaster(
            Sub(m)
                Dim first As VirtualLine = m.Answered(1, 1)
                m.Provider.TransferLine(m.Device(2).GUID, first.GUID)   ' a line dragged onto another device
                m.WaitFor(Function() m.OnDevice(first, 2) AndAlso m.Vx(1).Hybrid = 2, "transferred")
                Assert.False(m.OnDevice(first, 1))

                m.Ring(3)
                m.WaitFor(Function() m.Line(3).State = VirtualLine.LineState.ringing, "line 3 rings")
                m.Ring(4)
                m.WaitFor(Function() m.Line(4).State = VirtualLine.LineState.ringing, "line 4 rings")
                m.Provider.AnswerNext(m.Device(1).GUID)   ' F1: the longest ringing call
                m.WaitFor(Function() m.OnDevice(m.Line(3), 1), "line 3 answered")

                m.Provider.TakeNext()   ' the Next button
                m.WaitFor(Function() m.OnDevice(m.Line(4), 1) AndAlso m.Vx(4).State = "ON_AIR", "line 4 taken")
                Assert.Equal("ON_HOLD", m.Vx(3).State)
            End Sub)
    End Sub

    <Fact>
    Public Sub AnswerToBusyDevice_HoldsTheCall_OrDropsItInDumpMode()
        WithMaster(
            Sub(m)
                m.Answered(1, 1)
                m.Answered(2, 1)
                Assert.Equal("ON_HOLD", m.Vx(1).State)
                m.Provider.DumpMode = True
                m.Answered(3, 1)
                Assert.Equal("IDLE", m.Vx(2).State)
            End Sub)
    End Sub

    <Fact>
    Public Sub AcceptCalls_CloseAndOpenAll()
        WithMaster(
            Sub(m)
                m.Provider.SetAcceptCalls(New AcceptCallsChangedEventArgs("ALL", False))
                m.WaitFor(Function() m.Server.Model.Studios(1).BusyAll AndAlso m.Provider.Lines.Values.All(Function(l) Not l.AcceptCalls) AndAlso m.Provider.Providers.Values.All(Function(p) Not p.AcceptCalls), "closed")   ' the VX's busy_all reached the master, which opens only a studio it knows closed
                Assert.Contains("$status=ERR", m.Ring(1))
                m.Provider.SetAcceptCalls(New AcceptCallsChangedEventArgs("ALL", True))
                m.WaitFor(Function() Not m.Server.Model.Studios(1).BusyAll AndAlso m.Provider.Lines.Values.All(Function(l) l.AcceptCalls), "open")
            End Sub)
    End Sub

    <Fact>
    Public Sub CallDetailsEdits_ReachTheServer_NameAsCommentScreenedAsReadyHold()
        WithMaster(
            Sub(m)
                Dim call1 As PhonecallRecord = m.Answered(2, 1).PhonecallSession.Phonecall
                call1.Name = "Jane Doe"   ' as the call details dock does
                call1.SignalPropertyChanged(CallLogEventArgs.PropertyType.Name, call1.Name)
                m.WaitFor(Function() m.Vx(2).Comment = "Jane Doe", "comment")
                Dim call2 As PhonecallRecord = m.Answered(3, 2).PhonecallSession.Phonecall
                call2.Screened = True   ' a call marked screened while on air goes back on hold, ready
                call2.SignalPropertyChanged(CallLogEventArgs.PropertyType.Screened, True)
                m.WaitFor(Function() m.Vx(3).State = "ON_HOLD_READY" AndAlso m.Device(2).PhonecallSessions.Count = 0, "held ready")
            End Sub)
    End Sub

    <Fact>
    Public Sub AddressBook_ListAddUpdateDelete()
        WithMaster(
            Sub(m)
                Dim book As List(Of BookEntry) = m.Server.Model.Studios(1).Book
                Dim entry As CallProviderAddressBookEntry = m.Provider.CallProviderDirectoryEntries().Single()
                Assert.Equal({"Newsroom", "5550100", "h"}, {entry.Name, entry.Number, entry.Level})

                m.Provider.AddCallProviderDirectoryEntry(New CallProviderAddressBookEntry(0, "Traffic", "5550111", "a"))
                entry = m.Provider.CallProviderDirectoryEntries().Single(Function(e) e.Name = "Traffic")
                Assert.Equal({"5550111", "a"}, {entry.Number, entry.Level})

                entry.Number = "5550112"
                m.Provider.UpdateCallProviderDirectoryEntry(entry)
                Assert.Equal("5550112", book.Single(Function(b) b.Name = "Traffic").Number)

                m.Provider.DeleteCallProviderDirectoryEntry(entry.Id)
                Assert.Equal({"Newsroom"}, m.Provider.CallProviderDirectoryEntries().Select(Function(e) e.Name))
                Assert.Single(book)
            End Sub)
    End Sub

    ''' <summary>A VX that answers each command with reply(command), or stays silent when that is Nothing.</summary>
    Private Shared Function FakeVx(address As IPAddress, reply As Func(Of String, String)) As TcpListener
        Dim listener As New TcpListener(address, VxTcpClient.VX_SERVER_PORT)
        listener.Start()
        listener.BeginAcceptTcpClient(
            Sub(ar)
                Try
                    Using client As TcpClient = listener.EndAcceptTcpClient(ar), reader As New StreamReader(client.GetStream())
                        Dim line As String = reader.ReadLine()
                        While line IsNot Nothing
                            Dim trxi As Integer = line.LastIndexOf(" $trxi=")
                            Dim answer As String = reply(line.Substring(0, trxi))
                            If answer IsNot Nothing Then
                                Dim data As Byte() = Text.Encoding.ASCII.GetBytes(answer & line.Substring(trxi) & vbCrLf)
                                client.GetStream().Write(data, 0, data.Length)
                            End If
                            line = reader.ReadLine()
                        End While
                    End Using
                Catch ex As Exception
                End Try
            End Sub, Nothing)
        Return listener
    End Function

    ''' <summary>Each failure to reach the VX ends in CallProviderException, which FormMain_Load turns into the connection settings.</summary>
    <Fact>
    Public Sub Connect_Failures_AreConnectionErrors()
        Dim connect As Action(Of IPAddress, String) =
            Sub(host, password)
                Configure(host, password)
                TestSupport.OnUiThread(Sub() Assert.Throws(Of CallProviderException)(Function() New RemotingServerVx(Nothing, 5050, Nothing)))
            End Sub
        connect(NextAddress(), "")   ' nothing listening

        Dim address As IPAddress = NextAddress()
        Using server As New VxServer(address) With {.Password = "secret"}
            server.Start()
            connect(address, "wrong")   ' ack cc logged=FALSE
        End Using

        address = NextAddress()
        Dim err As TcpListener = FakeVx(address, Function(c) If(c.Contains("server_caps"), "indi cc server_caps=""i""", If(c.StartsWith("login"), "ack cc logged=TRUE", "ack cc $status=ERR")))
        connect(address, "")   ' get cc studio_list: ack cc $status=ERR
        err.Stop()

        address = NextAddress()
        Dim silent As TcpListener = FakeVx(address, Function(c) Nothing)
        connect(address, "")   ' no reply within 3 s
        silent.Stop()
    End Sub

End Class
