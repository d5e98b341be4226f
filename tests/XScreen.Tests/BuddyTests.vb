Imports System.Collections.Concurrent
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports VelroTo.Common.Settings
Imports XScreen.Core

''' <summary>
''' Buddy mode end to end (010 BinaryClient/TcpServer/CallProviderClient(Proxy)/CallProviderServer,
''' .NET Remoting ClientData on 3006; 009 RemotingServerVx/RemotingClientVx/CallProviderClientVx).
''' The master is this test domain, built as FormMain_Load builds it after its licence check, over the
''' VX stand-in. Globals.IsBuddy and the other statics are per process, so each buddy runs the buddy's
''' own classes in a second AppDomain (BuddySide) pointed at 127.0.0.1.
''' </summary>
<Collection("XScreen.Core Globals")>
Public Class BuddyTests
    Private Const Port As Integer = 5071

    ''' <summary>The master: VX stand-in, its RemotingServerVx with hybrids and lines, and ClientData on 3006.</summary>
    Private NotInheritable Class Master : Inherits MarshalByRefObject : Implements IDisposable
        Public ReadOnly Vx As VxServerStandIn.VxServer
        Public ReadOnly Server As RemotingServer
        Private Shared ReadOnly Data As New Lazy(Of RemotingServerData)(Function() New RemotingServerData())

        Public Sub New(vxAddress As String, Optional buddies As Integer = 2)
            TestSupport.Start()
            Vx = New VxServerStandIn.VxServer(IPAddress.Parse(vxAddress)) With {.Password = "pw"}
            Vx.Start()
            For Each kv In {"address=" & vxAddress, "user=user", "password=pw", "defaultstudio=Studio A", "promptstudio=false", "defaultshow=Morning", "defaultmode=Full control", "promptmode=false", "outbounddialprefix=", "dialprefixcharlength=0"}
                IniFile.SaveIniSetting(TestApplicationType.IniFile, "xscreen", kv.Split("="c)(0), kv.Split("="c)(1))
            Next
            ' What the licence check leaves behind for a licence with buddies.
            Licensing.BuddiesAllowed = buddies : Licensing.MaxLines = 12 : Licensing.Name = "Test studio"
            Globals.IsBuddy = False
            Globals.SetLocalIp(IPAddress.Parse("127.0.0.1"))  ' IPAddress.Loopback does not serialize on Mono
            Data.Value.InitStandardRemoting()
            Server = New RemotingServerVx(Nothing, Port, Nothing)
            Provider.InitServerDevices()
            Provider.CreateProviders()
        End Sub

        Public ReadOnly Property Provider As CallProviderServer
            Get
                Return Server.CallProvider
            End Get
        End Property

        Public Function BuddyCount() As Integer
            Return Provider.Buddies.Count
        End Function

        Public Function LineState(number As Integer) As String
            Return Provider.Lines.Values.Single(Function(l) l.LineNumber = number).State.ToString
        End Function

        ''' <summary>True once the master's own VX connection for a buddy's softphone has selected the studio, so that a line can be taken onto it.</summary>
        Public Function BuddySoftphoneReady() As Boolean
            Dim phones As IDictionary = CType(GetType(CallProviderVx).GetField("_VoipPhones", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Provider), IDictionary)
            Return phones.Values.Cast(Of Object).Any(Function(phone) phone.VxStudio.m_ConnectedToSelectedStudio)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Licensing.BuddiesAllowed = 0
            Server.CloseChannel()
            Provider.Dispose()
            Vx.Dispose()
        End Sub
    End Class

    ''' <summary>Runs a buddy in its own AppDomain, connected unless told otherwise; unloads it after.</summary>
    Private Shared Sub WithBuddy(test As Action(Of BuddySide), Optional connect As Boolean = True)
        Dim domain As AppDomain = AppDomain.CreateDomain("buddy", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Dim buddy = CType(domain.CreateInstanceAndUnwrap(GetType(BuddySide).Assembly.FullName, GetType(BuddySide).FullName), BuddySide)
        Try
            If connect Then
                Assert.Equal("connected", buddy.Connect(Port, False))
                Assert.True(buddy.WaitLinesAndDevices())
            End If
            test(buddy)
        Finally
            buddy.Close()
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>Waits up to 5 s for the value, then asserts it.</summary>
    Private Shared Sub Eventually(expected As Object, actual As Func(Of Object))
        SpinWait.SpinUntil(Function() Object.Equals(actual(), expected), 5000)
        Assert.Equal(expected, actual())
    End Sub

    <Fact>
    Public Sub Buddy_ConnectsChecksVersionAndGetsLinesAndDevices()
        Using master As New Master("127.0.0.71")
            WithBuddy(Sub(buddy)
                          Assert.Equal({"1:idle", "2:idle", "3:idle", "4:idle"}, buddy.Lines())
                          Assert.Equal({"Hybrid 1", "Hybrid 2"}, buddy.Devices())
                          Assert.Equal("Test studio", buddy.LicenceName())   ' licence limits come from the master
                          Assert.Equal(1, master.Provider.Buddies.Count)
                      End Sub)
            Eventually(0, Function() master.Provider.Buddies.Count)
            ' A buddy of another version is told so, and leaves.
            WithBuddy(Sub(buddy) Assert.Equal("version mismatch", buddy.Connect(Port, True)), False)
            Eventually(0, Function() master.Provider.Buddies.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Buddy_RefusedWhenAllBuddySlotsAreUsed()
        Using master As New Master("127.0.0.72", buddies:=1)
            WithBuddy(Sub(first) WithBuddy(Sub(second) Assert.Equal("All licensed buddies are currently in use (max allowed = 1).", second.Connect(Port, False)), False))
            Eventually(0, Function() master.Provider.Buddies.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CallAnsweredAndHeldOnBuddy_ShowsOnMaster()
        Using master As New Master("127.0.0.73")
            WithBuddy(Sub(buddy)
                          master.Vx.Execute("ring studio.line#3 number=""5551234"", caller_id=""Jane""")
                          Eventually("3:ringing", Function() buddy.Lines()(2))
                          buddy.Answer(3, "Hybrid 1")
                          Eventually("active", Function() master.LineState(3))
                          Eventually("3:active", Function() buddy.Lines()(2))
                          Eventually("ON_AIR", Function() master.Vx.Model.Studios(0).Lines(2).State)
                          buddy.Hold(3)
                          Eventually("held", Function() master.LineState(3))
                          Eventually("3:held", Function() buddy.Lines()(2))
                      End Sub)
        End Using
    End Sub

    ''' <summary>[xscreen] softphoneenabled on a buddy: its softphone device, which has no name, registers on the master and takes a call, whose name goes to the VX as its comment; the master then quits.</summary>
    <Fact>
    Public Sub CallAnsweredOnBuddySoftphone()
        Using master As New Master("127.0.0.79")
            IniFile.SaveIniSetting(TestApplicationType.IniFile, "xscreen", "softphoneenabled", "true")
            Try
                WithBuddy(Sub(buddy)
                              master.Vx.Execute("ring studio.line#3 number=""5551234"", caller_id=""Jane""")
                              Eventually("3:ringing", Function() buddy.Lines()(2))
                              Eventually(True, Function() master.BuddySoftphoneReady())   ' the buddy sees its softphone device before the master has connected it
                              buddy.Answer(3, Nothing)
                              Eventually("active", Function() master.LineState(3))
                              Eventually("ON_HANDSET", Function() master.Vx.Model.Studios(0).Lines(2).State)
                              For Each typed In {"K", "Ke", "Ken"}   ' typed into call details' Name: the VX gets it as the comment
                                  buddy.NameCall(3, typed)
                                  Thread.Sleep(150)
                              Next
                              Eventually("Ken", Function() master.Vx.Model.Studios(0).Lines(2).Comment)
                              Assert.Equal("ON_HANDSET", master.Vx.Model.Studios(0).Lines(2).State)
                              ' Quitting with the buddy still there: FormMain_FormClosed disposes the provider, which closes it, then closes it again.
                              master.Provider.Dispose()
                              master.Provider.Close()
                          End Sub)
            Finally
                IniFile.SaveIniSetting(TestApplicationType.IniFile, "xscreen", "softphoneenabled", "false")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CallData_CreatedAndReadByBuddyThroughRemoting()
        Using master As New Master("127.0.0.74")
            WithBuddy(Sub(buddy)
                          Dim callGuid As Guid = buddy.CreateCall("5551234", "Jane")
                          Assert.NotEqual(Guid.Empty, callGuid)
                          Assert.Equal("Jane", CStr(Data.Call.GetCallRecord(callGuid).Rows(0)("name")))   ' in the master's database
                          buddy.RenameCall(callGuid, "Jane Doe")   ' a buddy's edit goes to the master, which writes it
                          Eventually("Jane Doe", Function() buddy.CallName(callGuid))
                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub CallThatEnds_EntersTheCallLogOfTheMasterAndOfTheBuddy()
        Using master As New Master("127.0.0.79")
            WithBuddy(Sub(buddy)
                          buddy.OpenCallLog()
                          Dim callGuid As Guid
                          TestSupport.OnUiThread(
                              Sub()
                                  Using log As New FormCallLog() With {.CallProvider = master.Provider}
                                      master.Vx.Execute("ring studio.line#4 number=""5551234"", caller_id=""Jane""")
                                      Eventually("ringing", Function() master.LineState(4))
                                      Dim line As VirtualLine = master.Provider.Lines.Values.Single(Function(l) l.LineNumber = 4)
                                      callGuid = line.PhonecallSession.Phonecall.DbCallGuid
                                      master.Provider.Answer(master.Provider.Devices.Values.Single(Function(d) d.DeviceName = "Hybrid 1").GUID, line.GUID)
                                      Eventually("active", Function() master.LineState(4))
                                      master.Vx.Execute("hangup studio.line#4")
                                      Eventually("idle", Function() master.LineState(4))
                                      Assert.Contains(callGuid, Find(Of ListView)(log, "ListViewCallLog").Items.Cast(Of ListViewItemCallLog)().Select(Function(i) i.Phonecall.DbCallGuid))
                                  End Using
                              End Sub)
                          Eventually(True, Function() buddy.CallLogLists(callGuid))
                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Chat_BetweenMasterAndBuddy_AndClockCountdown()
        Using master As New Master("127.0.0.75")
            WithBuddy(Sub(buddy)
                          TestSupport.OnUiThread(
                              Sub()
                                  Using chat As New FormChat, clock As New ClockDock
                                      chat.CallProvider = master.Provider
                                      clock.CallProvider = master.Provider
                                      chat.Show() : clock.Show()
                                      buddy.Chat("@23:59 News")
                                      Dim label = Find(Of Label)(clock, "LabelDate"), grid = Find(Of DataGridView)(chat, "DataGridViewChat")
                                      SpinWait.SpinUntil(Function()
                                                             TestSupport.Pump()
                                                             Return grid.Rows.Count > 0 AndAlso label.Text.EndsWith("News")
                                                         End Function, 5000)
                                      Assert.Equal("@23:59 News", grid.Rows(0).Cells(2).Value)
                                      Assert.EndsWith(" - News", label.Text)   ' the countdown to 23:59 set from the chat
                                      Find(Of TextBox)(chat, "TextBoxChat").Text = "hello buddy"
                                      Find(Of Button)(chat, "ButtonSend").PerformClick()
                                  End Using
                              End Sub)
                          Eventually(True, Function() buddy.Chats().Contains(Globals.ChatName & ": hello buddy"))
                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectBuddy_FromMaster_EndsTheBuddy()
        Using master As New Master("127.0.0.76")
            WithBuddy(Sub(buddy)
                          ' Tools > Disconnect buddy > name: the item's Tag is the buddy's proxy.
                          master.Provider.DisconnectBuddy(master.Provider.Buddies.Single(), False)
                          Assert.Empty(master.Provider.Buddies)
                          Eventually("forced", Function() buddy.State())
                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub BuddyLosesTheMaster()
        Dim master As New Master("127.0.0.77")
        WithBuddy(Sub(buddy)
                      master.Dispose()
                      Eventually("disconnected", Function() buddy.State())
                  End Sub)
    End Sub

    <Fact>
    Public Sub RemoteInterface_DialsAnswersHoldsUnholdsAndHangsUp()
        Using master As New Master("127.0.0.78")
            ' As LoadComplete does with [remote] port set (read once, when Globals starts) and the audio engine built.
            Dim port As FieldInfo = GetType(Globals).GetField("GenericTcpRemoteInterfacePort")
            Dim audio As PhoneBOX.Audio.AudioControl = Globals.AudioControl
            port.SetValue(Nothing, 5072)
            Globals.AudioControl = Globals.InitAudioControl(IntPtr.Zero, False, 0)
            Dim remoteInterface = CType(Activator.CreateInstance(GetType(Globals).Assembly.GetType("XScreen.Core.TcpServerRemoteInterface"), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {master.Provider}, Nothing), IDisposable)
            Try
                Dim received As New ConcurrentQueue(Of String())
                Using socket As New Sockets.TcpClient("127.0.0.1", 5072)
                Dim remote As New VelroTo.Net.BBTcpClient(socket)
                AddHandler remote.DataReceived, Sub(s, e) received.Enqueue(e.Parameters.Cast(Of String).Prepend(e.PacketId.ToString).ToArray)
                ' AddLine: guid, number, idle text; AddDevice: guid, index, title (A, B, ...); LineCall: line guid, state, session guid, ...
                Dim lineGuid = Function(number As String) received.Last(Function(m) m(0) = "0" AndAlso m(2) = number)(1)
                Dim deviceGuid = Function(title As String) received.Last(Function(m) m(0) = "2" AndAlso m(3) = title)(1)
                Eventually(6, Function() received.Where(Function(m) m(0) = "0" OrElse m(0) = "2").Count)
                Send(remote, 0, deviceGuid("A"), lineGuid("1"), "5550199")   ' DialLine
                Eventually("5550199", Function() master.Vx.Model.Studios(0).Lines(0).Remote)
                master.Vx.Execute("ring studio.line#2 number=""5551234"", caller_id=""Jane""")
                Eventually("ringing", Function() master.LineState(2))
                Send(remote, 4, deviceGuid("B"), lineGuid("2"))   ' Answer
                ' The VX's answer event passes the line through held before the call is put on its device.
                Eventually(True, Function() master.Provider.Devices(New Guid(deviceGuid("B"))).HasSession(master.Provider.Lines(New Guid(lineGuid("2"))).PhonecallSession.GUID))
                Eventually("active", Function() master.LineState(2))
                Send(remote, 1, lineGuid("2"))   ' Hold
                Eventually("held", Function() master.LineState(2))
                Send(remote, 3, deviceGuid("A"), lineGuid("2"))   ' UnHold
                Eventually("active", Function() master.LineState(2))
                Send(remote, 2, received.Last(Function(m) m(0) = "4" AndAlso m(1) = lineGuid("2"))(3))   ' HangUp the session
                Eventually("idle", Function() master.LineState(2))
                End Using
            Finally
                remoteInterface.Dispose()
                port.SetValue(Nothing, 0)
                Globals.AudioControl = audio
            End Try
        End Using
    End Sub

    ''' <summary>The buddy's own window (FormMainXScreen's Load, then ShowForm once the master's lines are in): started once, its docks on screen.</summary>
    <Fact>
    Public Sub BuddyWindow_OpensWithTheMastersLinesInItsDocks()
        Using master As New Master("127.0.0.79")
            Dim ini As String = File.ReadAllText(TestApplicationType.IniFile)
            Try
                IniFile.SaveIniSetting(TestApplicationType.IniFile, "buddy", "master", "127.0.0.1")
                IniFile.SaveIniSetting(TestApplicationType.IniFile, "buddy", "port", Port.ToString)
                IniFile.SaveIniSetting(TestApplicationType.IniFile, "xscreen", "localip", "127.0.0.1")
                IniFile.SaveIniSetting(TestApplicationType.IniFile, "regional", "CountryCode", "44")
                WithBuddy(Sub(buddy) Assert.Equal({"1:on screen", "2:on screen", "3:on screen", "4:on screen", "buddies at the master: 1"}, buddy.OpenWindow(AddressOf master.BuddyCount)), False)
            Finally
                File.WriteAllText(TestApplicationType.IniFile, ini)
            End Try
        End Using
    End Sub

    Private Shared Function Find(Of T As Control)(form As Control, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Sub Send(client As VelroTo.Net.BBTcpClient, message As Integer, ParamArray parameters As String())
        client.Send(message, New ArrayList(parameters))
    End Sub

End Class

''' <summary>
''' The buddy's side, run in its own AppDomain: its statics are set as FormMain_Load sets them for a
''' buddy, and RemotingClientVx connects to the master on 127.0.0.1.
''' </summary>
Public Class BuddySide : Inherits MarshalByRefObject
    Private _Client As RemotingClient
    Private _Refused As String
    Private _State As String = "connected"
    Private ReadOnly _Complete As New ManualResetEvent(False)
    Private ReadOnly _Chats As New List(Of String)
    Private _CallLog As FormCallLog

    ''' <summary>A buddy of another version (the version it reports is its own assembly's).</summary>
    Private Class OtherVersionClient : Inherits RemotingClient
        Public Sub New(port As Integer)
            MyBase.New(Nothing, "127.0.0.1", port, Nothing)
        End Sub
        Protected Overrides Function CreateCallProviderClient(owner As Form, client As BinaryClient, dialResult As CallProvider.DialResultDelegate, version As Version) As CallProviderClient
            Return New XScreen.CallProviderClientVx(owner, client, dialResult, New Version(0, 9))
        End Function
    End Class

    ''' <summary>"connected", "version mismatch", the master's refusal text, or "no answer".</summary>
    Public Function Connect(port As Integer, otherVersion As Boolean) As String
        Globals.IsBuddy = True
        Globals.SetLocalIp(IPAddress.Parse("127.0.0.1"))
        Data.CoreDataProvider.CoreClientDataConnection = New RemotingClientData("127.0.0.1")
        Licensing.LoadBuddyLicense(ILicenseId.Type.XScreen)
        _Client = If(otherVersion, New OtherVersionClient(port), New XScreen.RemotingClientVx(Nothing, "127.0.0.1", port, Nothing))
        AddHandler _Client.CancelConnection, Sub(message) _Refused = message
        AddHandler _Client.Disconnected, Sub(s, e) _State = If(_State = "forced", _State, "disconnected")
        AddHandler _Client.ClientEvents.ServerForcedDisconnect, Sub(s, e) _State = "forced"
        AddHandler _Client.ClientEvents.BuddyLinesAndDevicesComplete, Sub(s, e) _Complete.Set()
        AddHandler _Client.ClientEvents.ChatReceived, Sub(s, e) _Chats.Add(e.Name & ": " & e.Text)
        SpinWait.SpinUntil(Function() _Refused IsNot Nothing OrElse _Client.Connected.WaitOne(0), 5000)
        If _Refused IsNot Nothing Then Return _Refused
        If Not _Client.Connected.WaitOne(0) Then Return "no answer"
        Return If(_Client.VersionOk, "connected", "version mismatch")
    End Function

    Public Function WaitLinesAndDevices() As Boolean
        Return _Complete.WaitOne(10000)
    End Function

    Public Function Lines() As String()
        Return _Client.ClientEvents.Lines.Values.OrderBy(Function(l) l.LineNumber).Select(Function(l) l.LineNumber & ":" & l.State.ToString).ToArray()
    End Function

    Public Function Devices() As String()
        Return _Client.ClientEvents.Devices.Values.Select(Function(d) d.DeviceName).OrderBy(Function(n) n).ToArray()
    End Function

    Private Function Line(number As Integer) As VirtualLine
        Return _Client.ClientEvents.Lines.Values.Single(Function(l) l.LineNumber = number)
    End Function

    ''' <summary>As a click on a ringing line with a device selected: answer to that device.</summary>
    Public Sub Answer(lineNumber As Integer, deviceName As String)
        Threading.SpinWait.SpinUntil(Function() Line(lineNumber).PhonecallSession IsNot Nothing, 5000)   ' the ringing call's session follows its state
        _Client.ClientEvents.Answer(_Client.ClientEvents.Devices.Values.Single(Function(d) d.DeviceName = deviceName).GUID, Line(lineNumber).GUID)
    End Sub

    Public Sub Hold(lineNumber As Integer)
        _Client.ClientEvents.HoldLineAsync(Line(lineNumber).GUID)
    End Sub

    Public Function CreateCall(number As String, name As String) As Guid
        Return Data.Call.CreateCallRecord(Now, number, True, name, "", "", "", "", _Client.ClientEvents.SoloGroup, "", 0, 0, 0)
    End Function

    Public Sub RenameCall(callGuid As Guid, name As String)
        _Client.ClientEvents.CallLogEntryChanged(callGuid, Globals.ClientGuid, CallLogEventArgs.PropertyType.Name, name)
    End Sub

    ''' <summary>As call details do when a name is typed for the line's call.</summary>
    Public Sub NameCall(lineNumber As Integer, name As String)
        Line(lineNumber).PhonecallSession.Phonecall.Name = name
        Line(lineNumber).PhonecallSession.Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Name, name)
    End Sub

    Public Function CallName(callGuid As Guid) As String
        Return CStr(Data.Call.GetCallRecord(callGuid).Rows(0)("name"))
    End Function

    ''' <summary>The buddy's call log on its provider, as ClientLoadComplete gives it.</summary>
    Public Sub OpenCallLog()
        _CallLog = New FormCallLog() With {.CallProvider = _Client.ClientEvents}
    End Sub

    Public Function CallLogLists(callGuid As Guid) As Boolean
        Return CType(_CallLog.Controls.Find("ListViewCallLog", True).Single(), ListView).Items.Cast(Of ListViewItemCallLog)().Any(Function(i) i.Phonecall.DbCallGuid = callGuid)
    End Function

    Public Sub Chat(text As String)
        _Client.ClientEvents.Chat(Guid.NewGuid, "buddy-pc", "Buddy", text)
    End Sub

    Public Function Chats() As String()
        Return _Chats.ToArray()
    End Function

    Public Function State() As String
        Return _State
    End Function

    Public Function LicenceName() As String
        Return Licensing.Name
    End Function

    ''' <summary>
    ''' Starts the buddy's main window as Sub Main does, its master named in the ini. A second after
    ''' the window is shown: each line of its lines dock, whether the screen shows it there, and how
    ''' many buddies the master has. Then the window ends.
    ''' </summary>
    Public Function OpenWindow(masterBuddies As Func(Of Integer)) As String()
        Dim seen As String() = Nothing
        TestSupport.OnUiThread(
            Sub()
                Using form As New XScreen.FormMainXScreen, timer As New Windows.Forms.Timer With {.Interval = 1000}, shot As New Drawing.Bitmap(1, 1)
                    Dim shownTicks As Integer
                    AddHandler timer.Tick,
                        Sub()
                            If form.Visible AndAlso form.ShowInTaskbar Then shownTicks += 1
                            If shownTicks < 2 OrElse seen IsNot Nothing Then Return
                            Using screen As Drawing.Graphics = Drawing.Graphics.FromImage(shot)
                                seen = form.Controls.Find("FlowLayoutPanelLines", True).Single().Controls.Cast(Of VisualLine).Select(
                                    Function(line)
                                        screen.CopyFromScreen(line.PointToScreen(New Drawing.Point(line.Width \ 2, line.Height \ 2)), Drawing.Point.Empty, shot.Size)
                                        Return line.VirtualLine.LineNumber & If(shot.GetPixel(0, 0).ToArgb = VisualLine.IdleColour.ToArgb, ":on screen", ":hidden")
                                    End Function).Append("buddies at the master: " & masterBuddies()).ToArray()
                            End Using
                            Application.ExitThread()
                        End Sub
                    timer.Start()
                    Application.Run(form)
                End Using
            End Sub)
        Return seen
    End Function

    Public Sub Close()
        If _Client IsNot Nothing Then _Client.Dispose()
    End Sub
End Class
