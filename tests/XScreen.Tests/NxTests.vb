Imports System.Net
Imports System.Windows.Forms
Imports AldeBexStandIn
Imports XScreen.Core
Imports XScreen.Core.My.Resources

''' <summary>
''' The Nx jobs of CallProviderNx (009) against the AldeBex stand-in, from where FormMain_Load is after
''' the licence check: RemotingServerNx builds the provider (show, director and mode chosen from the
''' ini defaults, so no dialog opens), then the devices and lines are made.
''' </summary>
<Collection("XScreen.Core Globals")>
Public Class NxTests
    Private Const NxAddress As String = "127.0.0.24"
    Private Shared ReadOnly Ep As New IPEndPoint(IPAddress.Loopback, 0)

    Private Shared Sub SetXScreen(key As String, value As String)
        VelroTo.Common.Settings.IniFile.SaveIniSetting(Globals.SettingsInifile, "xscreen", key, value)
    End Sub

    ''' <summary>
    ''' Runs test on a UI thread with the master's provider on the show Morning of an Nx12 (4 lines, 2
    ''' hybrids, directors Anna in locking and Ben in free access mode; a second show Drive), attached
    ''' as director (Nothing: as talent).
    ''' </summary>
    Private Shared Sub WithNx(director As String, test As Action(Of CallProviderNx, NxSystem, NxShow))
        TestSupport.Start()
        Dim nx = NxSystem.Start(NxAddress)
        Dim show As New NxShow("Morning", "nx-a", 4, 2)
        show.Directors.Add("Anna", False)
        show.Directors.Add("Ben", True)
        nx.Shows.AddRange({New NxShow("Drive", "nx-b", 6, 3), show})
        Dim settings = {"address", NxAddress, "defaultshow", "Morning", "defaultdirector", If(director, Resources.NXTalent), "defaultmode", Resources.ModeFullControl,
                        "postlinebuttonpause", "0", "outbounddialprefix", "9", "dialprefixcharlength", "4"}
        Dim saved As New Dictionary(Of String, String)
        For i = 0 To settings.Length - 1 Step 2
            saved(settings(i)) = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", settings(i), "")
            SetXScreen(settings(i), settings(i + 1))
        Next
        Dim maxLines = Licensing.MaxLines
        Licensing.MaxLines = 12   ' as the licence check leaves it
        Try
            TestSupport.OnUiThread(
                Sub()
                    Using owner As New Form()
                        owner.Handle.ToInt64()   ' the show and director choices are Invoked on the owner, as on FormMain during Load
                        Dim server As New RemotingServerNx(owner, 5050, Nothing)
                        Dim provider = CType(server.CallProvider, CallProviderNx)
                        Try
                            provider.InitServerDevices()
                            provider.CreateProviders()
                            test(provider, nx, show)
                        Finally
                            provider.Close()
                            server.CloseChannel()
                        End Try
                    End Using
                End Sub)
        Finally
            Licensing.MaxLines = maxLines
            For Each setting In saved
                SetXScreen(setting.Key, setting.Value)
            Next
        End Try
    End Sub

    Private Shared Function Line(provider As CallProvider, n As Integer) As VirtualLine
        Return provider.Lines.Values.Single(Function(l) l.LineNumber = n + 1)
    End Function

    Private Shared Function Device(provider As CallProvider, index As Integer) As VirtualDevice
        Return provider.Devices.Values.Single(Function(d) d.OwnerIndex = index)
    End Function

    <Theory>
    <InlineData("Anna", CallProvider.HandsetOperationMode.Locking)>
    <InlineData("Ben", CallProvider.HandsetOperationMode.FreeAccess)>
    Public Sub Start_ChoosesShowAndDirector_AndAddsTheLines(director As String, mode As CallProvider.HandsetOperationMode)
        WithNx(director,
            Sub(provider, nx, show)
                Assert.Equal("Morning", provider.ProviderSpecificParameter)
                Assert.Equal(mode, provider.HandsetMode)
                Assert.Equal(CallProvider.DeviceOperationMode.FullControl, provider.DeviceMode)
                Assert.Equal({director, "Hybrid 1", "Hybrid 2"}, provider.Devices.Values.OrderBy(Function(d) d.OwnerIndex).Select(Function(d) d.DeviceName).ToArray())
                Assert.Equal(4, provider.Lines.Count)
                Assert.True(provider.Lines.Values.All(Function(l) Not l.HasSession))
            End Sub)
    End Sub

    <Fact>
    Public Sub Start_AsTalent_DropsTheDirectorButtons_AndFailsWithoutAnNx()
        WithNx(Nothing,
            Sub(provider, nx, show)
                Assert.Equal({"Hybrid 1", "Hybrid 2"}, provider.Devices.Values.Select(Function(d) d.DeviceName).OrderBy(Function(s) s).ToArray())
                provider.PushDirectorButton(NxDirectorButtonType.DelayDump, True)
                provider.PushDirectorButton(NxDirectorButtonType.Recording, True)
                Assert.False(show.DelayDump Or show.Recording)
                SetXScreen("address", "127.0.0.25")   ' no Nx answers there
                Using owner As New Form()
                    owner.Handle.ToInt64()
                    Assert.Throws(Of CallProviderException)(Function() New CallProviderNx(owner, Nothing))
                End Using
            End Sub)
    End Sub

    ''' <summary>Firmware versions compare as numbers: 1.10 is new enough, 1.5 is not.</summary>
    <Fact>
    Public Sub FirmwareCheck_ComparesMajorAndMinorAsNumbers()
        Dim check As New FirmwareCheckNx()
        Assert.True(check.CheckFirmwareVersion("Nx12 V1.10.0, NX" & vbCrLf))
        Assert.False(check.CheckFirmwareVersion("Nx12 V1.5.0, NX" & vbCrLf))
    End Sub

    <Fact>
    Public Sub Call_RingsAndIsAnsweredHeldAndDropped()
        WithNx("Anna",
            Sub(provider, nx, show)
                Assert.Equal(0, nx.Ring(show, "01611234567"))
                Dim l = Line(provider, 0)
                Assert.Equal(VirtualLine.LineState.ringing, l.State)
                Assert.Equal("01611234567", l.PhonecallSession.Phonecall.Number)
                provider.Answer(l.GUID, Device(provider, 1).GUID, Ep, Ep)
                Assert.Equal(LineState.OnAir, show.Lines(0).State)
                Assert.Equal(VirtualLine.LineState.active, l.State)
                Assert.Equal(1, Device(provider, 1).PhonecallSessions.Count)
                provider.HoldLine(l.GUID)
                Assert.Equal(VirtualLine.LineState.OnHold, l.State)
                Assert.Equal(0, Device(provider, 1).PhonecallSessions.Count)
                provider.UnHold(l.GUID, Device(provider, 2).GUID, Ep, Ep)
                Assert.Equal(1, Device(provider, 2).PhonecallSessions.Count)
                provider.DropCall(l.PhonecallSession.PhonecallSessionGuid)
                Assert.False(l.HasSession)
                Assert.Equal(LineState.Idle, show.Lines(0).State)
                Assert.Equal(0, Device(provider, 2).PhonecallSessions.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub Lock_TogglesAndKeepsAConferenceCallThroughTheOtherCallsDrop()
        WithNx("Anna",
            Sub(provider, nx, show)
                Dim hybrid = Device(provider, 1)
                nx.Ring(show, "0161111")
                Dim a = Line(provider, 0)
                provider.Answer(a.GUID, hybrid.GUID, Ep, Ep)
                provider.LockCall(a.PhonecallSession.PhonecallSessionGuid)
                Assert.Equal(VirtualLine.LineState.ActiveLocked, a.State)
                provider.DropCall(a.PhonecallSession.PhonecallSessionGuid)   ' a locked call stays
                Assert.True(a.HasSession)
                provider.LockCall(a.PhonecallSession.PhonecallSessionGuid)
                Assert.Equal(VirtualLine.LineState.active, a.State)

                hybrid.SetConferenceModeWithoutForwarding(True)
                nx.Ring(show, "0162222")
                Dim b = Line(provider, 1)
                provider.Answer(b.GUID, hybrid.GUID, Ep, Ep)
                Assert.Equal(2, hybrid.PhonecallSessions.Count)
                Assert.Equal({LineState.OnAir, LineState.OnAir}, {show.Lines(0).State, show.Lines(1).State})
                provider.DropCall(b.PhonecallSession.PhonecallSessionGuid)
                Assert.False(b.HasSession)
                Assert.Equal(VirtualLine.LineState.active, a.State)
                Assert.Equal(LineState.OnAir, show.Lines(0).State)
                Assert.Equal(1, hybrid.PhonecallSessions.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub Dial_FromTheHandset_SeizesALineAndKeysThePrefixedNumber()
        WithNx("Anna",
            Sub(provider, nx, show)
                Dim l = provider.GetFreeDialLine()   ' as Make call picks it: the idle lines are free, the last first
                Assert.Equal(4, l.LineNumber)
                provider.Dial(Device(provider, 0).GUID, l.GUID, "01234567", Ep, Ep, Nothing, Nothing)
                Dim deadline = Now.AddSeconds(10)
                While (show.Lines(3).CallerId <> "901234567" OrElse Not l.HasSession) AndAlso Now < deadline
                    TestSupport.Pump()
                End While
                Assert.Equal("901234567", show.Lines(3).CallerId)   ' more than 4 digits: the prefix goes first
                Assert.Equal(LineState.Speaker, show.Lines(3).State)
                Assert.True(l.PhonecallSession.Established)
                Assert.Equal("01234567", l.PhonecallSession.Phonecall.Number)
                Assert.Equal(1, Device(provider, 0).PhonecallSessions.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub DirectorButtons_DelayDumpRecordAndNext()
        WithNx("Anna",
            Sub(provider, nx, show)
                Dim pressed As New List(Of String)
                AddHandler provider.ButtonStateChanged, Sub(s, e) pressed.Add(e.ButtonInfo.ToString() & "=" & e.State)
                provider.PushDirectorButton(NxDirectorButtonType.DelayDump, True)
                Assert.True(show.DelayDump)
                provider.PushDirectorButton(NxDirectorButtonType.DelayDump, False)
                provider.PushDirectorButton(NxDirectorButtonType.Recording, True)
                Assert.Equal({"DelayDump=True", "DelayDump=False", "Recording=True"}, pressed)
                Assert.True(show.Recording)

                ' Next: the call screened on the handset is made ready for air and leaves the handset.
                nx.Ring(show, "0163333")
                Dim l = Line(provider, 0)
                provider.Answer(l.GUID, Device(provider, 0).GUID, Ep, Ep)
                Assert.Equal(1, Device(provider, 0).PhonecallSessions.Count)
                provider.PushDirectorButton(NxDirectorButtonType.NXNext, True)
                Assert.Equal(LineState.ReadyNext, show.Lines(0).State)
                Assert.Equal(VirtualLine.LineState.Ready, l.State)
                Assert.True(l.PhonecallSession.Phonecall.Screened)
                Assert.Equal(0, Device(provider, 0).PhonecallSessions.Count)
            End Sub)
    End Sub

End Class
