Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports PhoneBOX.Audio
Imports VelroTo.Common.Settings
Imports XScreen.Core

''' <summary>
''' The audio-side jobs through the program's own classes, from where FormMain_Load is after
''' its licence check: the softphone handset over SIP (a UdpClient peer in the test plays the VX's SIP
''' side), vSet handsets through vSetListener, recordings in the Editor menu and the wave editor, the
''' daily purge; and the codec and HD rules (Globals.SetCodecs, GetBestFitCodecDefinition, Lines.vb).
''' </summary>
<Collection("XScreen.Core Globals")>
Public Class AudioJobsTests

    ''' <summary>The master on the VX stand-in: RemotingServerVx builds CallProviderVx from the ini defaults (no dialog), then its devices and lines.</summary>
    Private NotInheritable Class VxMaster : Implements IDisposable
        Public ReadOnly Vx As VxServerStandIn.VxServer
        Public ReadOnly Server As RemotingServer
        Public ReadOnly Visuals As New List(Of VisualDevice)

        Public Sub New(vxAddress As String, ParamArray settings As String())
            TestSupport.Start()
            Vx = New VxServerStandIn.VxServer(IPAddress.Parse(vxAddress)) With {.Password = "pw"}
            Vx.Start()
            For Each kv In {"address=" & vxAddress, "user=user", "password=pw", "defaultstudio=Studio A", "promptstudio=false", "defaultshow=Morning",
                            "defaultmode=Full control", "promptmode=false", "softphoneenabled=false", "vsetenabled=false"}.Concat(settings)
                IniFile.SaveIniSetting(TestApplicationType.IniFile, "xscreen", kv.Split("="c)(0), kv.Split("="c)(1))
            Next
            Licensing.MaxLines = 12 : Licensing.MaxDevices = 8   ' as the licence check leaves them
            Globals.IsBuddy = False
            Globals.SetLocalIp(IPAddress.Loopback)
            Server = New RemotingServerVx(Nothing, 5072, Nothing)
            ' As the devices dock does for each added device: its control, here without audio.
            ' Each device's visual gets a window handle, as when shown in the dock, so SessionRemoved can BeginInvoke.
            AddHandler Server.CallProvider.DeviceAdded,
                Sub(s, e)
                    Visuals.Add(New VisualDevice(Nothing, Visuals.Count + 1, "A", e.VirtualDevice, True))
                    Visuals.Last().CreateControl()
                End Sub
            Server.CallProvider.InitServerDevices()
            Server.CallProvider.CreateProviders()
        End Sub

        Public Function Device(index As Integer) As VirtualDevice
            Return Server.CallProvider.Devices.Values.Single(Function(d) d.OwnerIndex = index)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' CallProviderVx.Close leaves the vSet listener's port open; it is closed here so the next master can start.
            Dim hook = GetType(CallProviderVx).GetField("vSetHook", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Server.CallProvider)
            If hook IsNot Nothing Then CType(GetType(vSetListener).GetField("_Server", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(hook), TcpServer).Close()
            Server.CloseChannel()
            Server.CallProvider.Dispose()
            Vx.Dispose()
            Visuals.ForEach(Sub(v) v.Dispose())
        End Sub
    End Class

    Private Shared Sub SetCodecs(hd As Boolean)
        Licensing.HD = hd
        Globals.SupportedCodecs.Clear()
        Globals.SetCodecs()
    End Sub

    Private Shared Function Offer(port As Integer, ParamArray formats As String()) As String
        Return String.Join(vbCrLf, {"v=0", "o=- 1 1 IN IP4 127.0.0.1", "s=-", "c=IN IP4 127.0.0.1", "t=0 0", "m=audio " & port & " RTP/AVP " & String.Join(" ", formats.Select(Function(f) f.Split(" "c)(0)))}.Concat(
            formats.Where(Function(f) f.Contains(" ")).Select(Function(f) "a=rtpmap:" & f))) & vbCrLf
    End Function

    ''' <summary>Sends count A-law RTP packets (20 ms, a loud square wave) to the endpoint.</summary>
    Private Shared Sub SendRtp(destination As IPEndPoint, count As Integer)
        Using rtp As New UdpClient(New IPEndPoint(IPAddress.Parse("127.0.0.1"), 0))
            For i = 0 To count - 1
                Dim packet(171) As Byte
                packet(0) = &H80 : packet(1) = 8 : packet(3) = CByte(i Mod 256)
                For j = 12 To 171
                    packet(j) = If((j \ 10) Mod 2 = 0, CByte(&HAA), CByte(&H2A))
                Next
                rtp.Send(packet, packet.Length, destination)
                Thread.Sleep(20)
            Next
        End Using
    End Sub

    ''' <summary>Codec lists by licence, the codec the engine picks from an offer for them, and the re-INVITE rule of VirtualLine.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Codecs_SetByLicenceChosenFromOffersAndReinvitesRuledByHd(hd As Boolean)
        TestSupport.Start()
        Globals.SetLocalIp(IPAddress.Loopback)
        Globals.AudioControl = Globals.InitAudioControl(IntPtr.Zero, False, 4)
        SetCodecs(hd)
        Try
            Dim hdCodecs = {CodecDefinition.Codecs.L1632000, CodecDefinition.Codecs.G722, CodecDefinition.Codecs.L168000, CodecDefinition.Codecs.L1644000, CodecDefinition.Codecs.L1648000, CodecDefinition.Codecs.L1688200}
            Assert.Equal(If(hd, hdCodecs, {}).Concat({CodecDefinition.Codecs.PCMA, CodecDefinition.Codecs.PCMU}), Globals.SupportedCodecs)

            Dim best = Globals.AudioControl.GetBestFitCodecDefinition(Offer(7000, "0", "9", "96 L16/32000", "101 telephone-event/8000"), Globals.SupportedCodecs)
            Assert.Equal(If(hd, "L16/32000", "PCMU/8000"), best.GetCodec())
            Assert.Equal(New IPEndPoint(IPAddress.Loopback, 7000), best.ConnectionEndpoint)
            Assert.Equal(CodecDefinition.Codecs.DTMF, Globals.AudioControl.GetBestFitCodecDefinition(Offer(7000, "101 telephone-event/8000"), Globals.SupportedCodecs).Codec)
            Assert.Equal(CodecDefinition.Codecs.G711, Globals.AudioControl.DefaultCodec.Codec)   ' [audio] payload 8: PCMA

            ' A re-INVITE on a line: G.711 passes; a codec only the HD licence supports (G.722, L16) only with it; no SDP never.
            Dim line As New VirtualLine("P", 1, "Line 1", "", 0, IPAddress.Loopback, 0, 0, Nothing, False, True)
            Dim session As New ReinviteSession()
            line.AddSession(session)
            Dim reinvite = Function(body As String, type As String) session.Offer(VelroTo.SIP.SIPRequest.GetRequest("INVITE sip:a SIP/2.0" & vbCrLf & "To: <sip:a>;tag=t" & vbCrLf &
                If(type = "", "", "Content-Type: " & type & vbCrLf) & vbCrLf & body, Nothing))
            Assert.Equal(VelroTo.SIP.OfferingEventArgs.AcceptType.yes, reinvite(Offer(7002, "8"), "application/sdp"))
            Dim hdOnly = If(hd, VelroTo.SIP.OfferingEventArgs.AcceptType.yes, VelroTo.SIP.OfferingEventArgs.AcceptType.no)
            Assert.Equal(hdOnly, reinvite(Offer(7002, "9"), "application/sdp"))
            Assert.Equal(hdOnly, reinvite(Offer(7002, "96 L16/48000"), "application/sdp"))
            Assert.Equal(VelroTo.SIP.OfferingEventArgs.AcceptType.no, reinvite("", ""))
        Finally
            SetCodecs(False)
        End Try
    End Sub

    Private Class ReinviteSession
        Inherits PhonecallSession
        Public Sub New()
            MyBase.New(Now, True, True, "", "P", 1)
        End Sub
        Protected Overrides ReadOnly Property ProviderJitter As TimeSpan = TimeSpan.Zero
        Public Function Offer(request As VelroTo.SIP.SIPRequest) As VelroTo.SIP.OfferingEventArgs.AcceptType
            Dim e As New VelroTo.SIP.OfferingEventArgs(request)
            OnSessionReinvite(e)
            Return e.Accept
        End Function
    End Class

    ''' <summary>
    ''' [xscreen] softphoneenabled: the master's VOIPMASTER device carries the softphone (a SIP handset
    ''' device). The VX's INVITE is answered with the codec the licence allows, the call's RTP is recorded,
    ''' and the VX's BYE hangs up and makes the recording available.
    ''' </summary>
    <Fact>
    Public Sub Softphone_AnswersTheVxOverSipRecordsAndHangsUp()
        Dim sip As New IPEndPoint(IPAddress.Parse("127.0.0.62"), 5060)
        Environment.SetEnvironmentVariable("PHONEBOX_HANDSET_SIP", sip.ToString())
        SetCodecs(False)
        Using master As New VxMaster("127.0.0.61", "softphoneenabled=true"), peer As New UdpClient(New IPEndPoint(IPAddress.Parse("127.0.0.61"), 0))
            Dim device = master.Device(0)
            Assert.Equal("VOIPMASTER", device.DeviceName)
            Dim handset = Assert.IsType(Of AudioDeviceHandset)(device.AudioDevice)
            Dim hungUp As New ManualResetEventSlim(), recorded As RecordingAvailableEventArgs = Nothing
            AddHandler handset.HangUp, Sub(s, e) hungUp.Set()
            AddHandler handset.RecordingAvailable, Sub(s, e) recorded = e

            Dim request = Function(method As String, cseq As Integer, body As String) As String
                              Dim message = method & " sip:SoftPhone@" & sip.ToString() & " SIP/2.0" & vbCrLf & "Via: SIP/2.0/UDP " & peer.Client.LocalEndPoint.ToString() & ";branch=z9hG4bK" & cseq & vbCrLf &
                                  "From: <sip:vx@127.0.0.61>;tag=vx1" & vbCrLf & "To: <sip:SoftPhone@127.0.0.62>" & vbCrLf & "Call-ID: call-16@127.0.0.61" & vbCrLf & "CSeq: " & cseq & " " & method & vbCrLf &
                                  If(body = "", "", "Content-Type: application/sdp" & vbCrLf) & "Content-Length: " & body.Length & vbCrLf & vbCrLf & body
                              Dim data = System.Text.Encoding.UTF8.GetBytes(message)
                              peer.Send(data, data.Length, sip)
                              If method = "ACK" Then Return Nothing
                              peer.Client.ReceiveTimeout = 5000
                              Return System.Text.Encoding.UTF8.GetString(peer.Receive(Nothing))
                          End Function
            Dim answer = request("INVITE", 1, Offer(7010, "0", "8"))
            Assert.StartsWith("SIP/2.0 200 OK", answer)
            Assert.Contains("Call-ID: call-16@127.0.0.61", answer)
            Assert.Contains("a=rtpmap:8 PCMA/8000", answer)   ' PCMA comes before PCMU in SupportedCodecs
            Assert.Equal("488 Not Acceptable Here", request("INVITE", 2, Offer(7012, "96 L16/48000")).Split({vbCrLf}, StringSplitOptions.None)(0).Substring(8))   ' HD codecs need the HD licence
            request("ACK", 1, "")
            Dim rtpPort = CInt(Text.RegularExpressions.Regex.Match(answer, "m=audio (\d+)").Groups(1).Value)
            SendRtp(New IPEndPoint(sip.Address, rtpPort), 25)
            Assert.StartsWith("SIP/2.0 200 OK", request("BYE", 3, ""))
            Assert.True(hungUp.Wait(5000))
            Assert.NotNull(recorded)
            Assert.True(recorded.RecordingLength > TimeSpan.FromMilliseconds(300))
            Dim pcm = File.ReadAllBytes(Path.Combine(Globals.AudioFolder, recorded.RecordingGuid.ToString() & ".pcm"))
            Assert.Contains(pcm.Where(Function(b, i) i Mod 2 = 1), Function(b) b <> 0 AndAlso b <> &HFF)   ' the call's audio, not only silence
        End Using
    End Sub

    ''' <summary>
    ''' A ringing line answered to the master softphone through CallProviderVx: the VX stand-in takes it on hybrid 0 (the
    ''' master handset, ON_HANDSET), the VOIPMASTER device gets the call and the VX calls the softphone over SIP (its
    ''' offer reaches the handset, which records); dropping the call has the VX send BYE, which ends the recording.
    ''' </summary>
    <Fact>
    Public Sub Softphone_TakesALineAnsweredToItThroughTheVxAndHangsUpOnDrop()
        Dim sip As New IPEndPoint(IPAddress.Parse("127.0.0.69"), 5060)
        Environment.SetEnvironmentVariable("PHONEBOX_HANDSET_SIP", sip.ToString())
        SetCodecs(False)
        Using master As New VxMaster("127.0.0.68", "softphoneenabled=true")
            master.Vx.Softphone = sip
            Dim device = master.Device(0)
            Dim handset = Assert.IsType(Of AudioDeviceHandset)(device.AudioDevice)
            Dim hungUp As New ManualResetEventSlim(), recorded As RecordingAvailableEventArgs = Nothing
            AddHandler handset.HangUp, Sub(s, e) hungUp.Set()
            AddHandler handset.RecordingAvailable, Sub(s, e) recorded = e

            master.Vx.Execute("ring studio.line#3 number=""5551234"", caller_id=""Jane""")
            Dim line3 = master.Server.CallProvider.Lines.Values.Single(Function(l) l.LineNumber = 3)
            Assert.True(SpinWait.SpinUntil(Function() line3.HasSession, 5000))
            Dim session = line3.PhonecallSession
            master.Server.CallProvider.Answer(line3.GUID, device.GUID, New IPEndPoint(IPAddress.Loopback, 0), New IPEndPoint(IPAddress.Loopback, 0))
            Assert.True(SpinWait.SpinUntil(Function() device.HasSession(session.PhonecallSessionGuid) AndAlso handset.HandsetSession.RemoteSDPBody IsNot Nothing, 5000))
            Assert.Contains("c=IN IP4 127.0.0.68", handset.HandsetSession.RemoteSDPBody)   ' the VX's own RTP address
            Assert.Equal("ON_HANDSET", master.Vx.Model.Studios(0).GetLine(3).State)   ' taken on hybrid 0, the master handset

            Thread.Sleep(300)
            master.Server.CallProvider.DropCall(session.PhonecallSessionGuid)
            Assert.True(SpinWait.SpinUntil(Function() master.Vx.Model.Studios(0).GetLine(3).State = "IDLE", 3000))   ' the VX drops the line
            Assert.True(hungUp.Wait(5000))
            Assert.NotNull(recorded)
            Assert.True(recorded.RecordingLength > TimeSpan.FromMilliseconds(200))
            Assert.True(SpinWait.SpinUntil(Function() Not line3.HasSession AndAlso Not device.HasSession(session.PhonecallSessionGuid), 5000))   ' the line and the device let the call go
        End Using
    End Sub

    ''' <summary>
    ''' [xscreen] vsetenabled: vSetListener on 20518 takes the configured vSet's connection, the device
    ''' shows connected, the vSet's commands are relayed to the VX and its answers come back; answering a
    ''' line on the vSet puts it on that handset at the VX; a vSet that goes away is taken again when it
    ''' comes back. The VX stand-in listens on ::1, since a
    ''' listener on 127.0.0.x:20518 and the vSet listener on 0.0.0.0:20518 can't both be open.
    ''' </summary>
    <Fact>
    Public Sub VSet_ConnectsRelaysToTheVxTakesALineAndReconnects()
        TestSupport.Start()
        IniFile.SaveIniSetting(TestApplicationType.IniFile, "Vset", "ipaddress", "127.0.0.63")
        Using master As New VxMaster("::1", "vsetenabled=true"), vset As New TcpClient(New IPEndPoint(IPAddress.Parse("127.0.0.63"), 0))
            Dim device = master.Device(0)
            Assert.Equal("VSET MASTER", device.DeviceName)
            Dim states As New Concurrent.ConcurrentQueue(Of Boolean)
            AddHandler device.DeviceConnectionStateChanged, Sub(s, e) states.Enqueue(e.IsConnected)
            vset.Connect(IPAddress.Loopback, 20518)
            Dim writer As New StreamWriter(vset.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim reader As New StreamReader(vset.GetStream())
            vset.ReceiveTimeout = 5000
            Dim readUntil = Function(text As String) As String
                                Dim line As String = reader.ReadLine()
                                While Not line.Contains(text)
                                    line = reader.ReadLine()
                                End While
                                Return line
                            End Function
            Assert.True(SpinWait.SpinUntil(Function() states.Count = 1, 5000))
            writer.WriteLine("select studio id = 1")
            writer.WriteLine("get line_list")
            Assert.DoesNotContain("$trxi", readUntil("line_list"))

            master.Vx.Execute("ring studio.line#2 number=""5551234"", caller_id=""Jane""")
            Dim line2 = master.Server.CallProvider.Lines.Values.Single(Function(l) l.LineNumber = 2)
            SpinWait.SpinUntil(Function() line2.HasSession, 5000)
            master.Server.CallProvider.Answer(line2.GUID, device.GUID, New IPEndPoint(IPAddress.Loopback, 0), New IPEndPoint(IPAddress.Loopback, 0))
            Dim onHandset = readUntil("ON_HANDSET")
            Assert.Contains("raddr=""::1""", onHandset)
            Assert.Contains("127.0.0.63", onHandset)

            ' In conference mode the vSet's lines are locked while it answers another, and unlocked after.
            device.SetConferenceModeWithoutForwarding(True)
            master.Vx.Execute("ring studio.line#3 number=""5555678"", caller_id=""Joe""")
            Dim line3 = master.Server.CallProvider.Lines.Values.Single(Function(l) l.LineNumber = 3)
            SpinWait.SpinUntil(Function() line3.HasSession, 5000)
            master.Server.CallProvider.Answer(line3.GUID, device.GUID, New IPEndPoint(IPAddress.Loopback, 0), New IPEndPoint(IPAddress.Loopback, 0))
            readUntil("line#3 state=ON_HANDSET")
            readUntil("line#2 state=")   ' the last command for line 2 comes after the take
            Assert.False(master.Vx.Model.Studios(0).GetLine(2).Locked)

            vset.Close()   ' the handset goes away, and is taken again when it comes back
            Using again As New TcpClient(New IPEndPoint(IPAddress.Parse("127.0.0.63"), 0))
                Assert.True(SpinWait.SpinUntil(Function() states.Count = 2, 5000))
                again.Connect(IPAddress.Loopback, 20518)
                Assert.True(SpinWait.SpinUntil(Function() states.Count = 3, 5000))
                Assert.Equal({True, False, True}, states.ToArray())
            End Using
        End Using
    End Sub




    Private Shared Sub SetGlobal(name As String, value As Object)
        GetType(Globals).GetField(name, BindingFlags.Public Or BindingFlags.Static).SetValue(Nothing, value)   ' read-only fields Globals fills from the ini once
    End Sub

    ''' <summary>
    ''' A device's recording reaches the Editor menu (last five kept, the oldest file deleted) and opens in
    ''' the external editor set in [Audio] ExternalEditor (a process started with a copy of the file) or,
    ''' with none set, in the built-in editor dialog.
    ''' </summary>
    <Fact>
    Public Sub Recording_InTheEditorMenuAndOpenedInTheWaveEditor()
        TestSupport.Start()
        Globals.SetLocalIp(IPAddress.Loopback)
        Globals.AudioControl = Globals.InitAudioControl(IntPtr.Zero, False, 4)
        Dim copy As String = Path.Combine(TestApplicationType.Folder, "edited.pcm")
        File.Delete(copy)
        Dim callGuid As Guid = Data.Call.CreateCallRecord(Now, "01632960002", True, "Bea Caller", "York", "", "", "", Data.CoreDataProvider.DataGroup, "P", 0, 0, 0)
        TestSupport.OnUiThread(
            Sub()
                Dim provider As New TestProvider()
                Using form As New TestForm(provider, True)
                    form.Show()
                    Dim device As New VirtualDevice(Drawing.Color.Aqua, Globals.ClientGuid, 0, "", 1, VirtualDevice.DeviceTypes.Phone) With {.Handset = True}
                    provider.OnDeviceAdded(New DeviceEventArgs(device, Nothing, True))
                    Dim audio As AudioDevice = device.VisualDevice.AudioDevice
                    Dim files As New List(Of String)
                    For i = 1 To 6
                        Dim session As New TestSession()
                        session.SetPhonecall(New PhonecallRecord(callGuid))
                        Using probe As New UdpClient(New IPEndPoint(IPAddress.Parse("127.0.0.64"), 0))
                            session.LocalAudioEndpoint = CType(probe.Client.LocalEndPoint, IPEndPoint)
                        End Using
                        audio.StartAudio(session)
                        SendRtp(session.LocalAudioEndpoint, If(i = 1, 10, 2))
                        audio.StopAudio(session.PhonecallSessionGuid)
                        TestSupport.Pump() : Thread.Sleep(50) : TestSupport.Pump()
                        Dim item = form.Editor.DropDownItems(form.Editor.DropDownItems.Count - 1)
                        files.Add(CStr(item.Tag))
                        Assert.Contains("Bea Caller, York", item.Text)
                    Next
                    Assert.Equal(5, form.Editor.DropDownItems.Count)
                    Assert.False(File.Exists(files(0)))
                    Assert.True(New FileInfo(files(5)).Length > 0)

                    SetGlobal("ExternalEditor", "/bin/cp")
                    SetGlobal("ExternalEditorArguments", "{0} " & copy)
                    Try
                        form.Editor.DropDownItems(4).PerformClick()
                        SpinWait.SpinUntil(Function() File.Exists(copy) AndAlso New FileInfo(copy).Length = New FileInfo(files(5)).Length, 5000)
                        Assert.Equal(File.ReadAllBytes(files(5)), File.ReadAllBytes(copy))
                    Finally
                        SetGlobal("ExternalEditor", "")
                    End Try

                    Dim shown As String = Nothing
                    Using closer As New System.Windows.Forms.Timer With {.Interval = 100}
                        AddHandler closer.Tick, Sub()
                                                    For Each dialog In Application.OpenForms.OfType(Of MediaSuite.DialogWaveEdit)().ToList()
                                                        shown = String.Join("|", dialog.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                                                        dialog.Close()
                                                    Next
                                                End Sub
                        closer.Start()
                        form.Editor.DropDownItems(4).PerformClick()
                    End Using
                    Assert.Contains("24 bit, 48000 Hz", shown)   ' the XScreen flavour's editor format
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' On the master a device's recording goes through its virtual device to the server: the Recording row and
    ''' the links to the touched calls are stored, so the call log lists the call with the recording icon; a call that enters
    ''' the log after its recording has it in its row (the schema's trigger fills the Call row).
    ''' </summary>
    <Fact>
    Public Sub Recording_OnTheMasterStoredWithItsCallAndShownInTheCallLog()
        Using master As New VxMaster("127.0.0.66", "defaultmode=Screener")
            Globals.AudioControl = Globals.InitAudioControl(IntPtr.Zero, False, 4)
            Dim callGuid As Guid = Data.Call.CreateCallRecord(Now.AddSeconds(-5), "01632960004", True, "Cy Caller", "Hull", "", "", "", Data.CoreDataProvider.DataGroup, "P", 0, 0, 0)
            TestSupport.OnUiThread(
                Sub()
                    Using form As New TestForm(master.Server.CallProvider, True)
                        form.Show()
                        form.Release()   ' the recording reaches the form through its devices dock
                        Dim device = master.Device(1)
                        master.Server.CallProvider.OnDeviceAdded(New DeviceEventArgs(device, Nothing, True))   ' as the devices dock takes it, with audio
                        Dim log = CType(form.Docks(3), FormCallLog)   ' the call log lists the call
                        log._CallProvider_CallLogEntry(Nothing, New CallLogEventArgs(callGuid, Guid.Empty, CallLogEventArgs.Change.added))
                        Dim session As New TestSession()
                        session.SetPhonecall(New PhonecallRecord(callGuid))
                        Using probe As New UdpClient(New IPEndPoint(IPAddress.Parse("127.0.0.67"), 0))
                            session.LocalAudioEndpoint = CType(probe.Client.LocalEndPoint, IPEndPoint)
                        End Using
                        device.VisualDevice.AudioDevice.StartAudio(session)
                        SendRtp(session.LocalAudioEndpoint, 10)
                        device.VisualDevice.AudioDevice.StopAudio(session.PhonecallSessionGuid)
                        TestSupport.Pump() : Thread.Sleep(50) : TestSupport.Pump()

                        Dim recordingGuid = Path.GetFileNameWithoutExtension(CStr(form.Editor.DropDownItems(form.Editor.DropDownItems.Count - 1).Tag))
                        Assert.Equal({callGuid}, Data.Recording.GetRecordingCalls(New Guid(recordingGuid)).Rows.Cast(Of DataRow)().Select(Function(r) CType(r("CallGuid"), Guid)))
                        Dim list = CType(log.Controls.Find("ListViewCallLog", True).Single(), ListViewCallLog)
                        Dim cell = list.Items.Cast(Of ListViewItemCallLog)().Single(Function(i) i.Phonecall.DbCallGuid = callGuid).SubItems(1)
                        Dim icons = CType(GetType(ListViewCallLog).GetField("_SubItemImages", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(list), Runtime.CompilerServices.ConditionalWeakTable(Of ListViewItem.ListViewSubItem, Object))
                        Dim icon As Object = Nothing
                        Assert.True(icons.TryGetValue(cell, icon))
                        Assert.Equal(CInt(ImageListSmallIndex.AudioDownLoaded), CInt(icon))

                        ' A call that enters the log after its recording (it leaves its device first) brings the recording in its row.
                        log.Clear()
                        log._CallProvider_CallLogEntry(Nothing, New CallLogEventArgs(callGuid, Guid.Empty, CallLogEventArgs.Change.added))
                        cell = list.Items.Cast(Of ListViewItemCallLog)().Single(Function(i) i.Phonecall.DbCallGuid = callGuid).SubItems(1)
                        Assert.Equal(New Guid(recordingGuid), Assert.IsType(Of Dictionary(Of String, CallRecordingRecord))(cell.Tag).Values.Single().RecordingGuid)
                    End Using
                End Sub)
        End Using
    End Sub

    ''' <summary>The daily purge: FormMain's purge timer → CallProviderServer.PurgeAudioRecordings (rows and .pcm files past 7 days), then the calls past PurgeCalls.</summary>
    <Fact>
    Public Sub Purge_DailyTimerDeletesOldRecordingsTheirFilesAndOldCalls()
        Using master As New VxMaster("127.0.0.65")
            Dim oldCall As Guid = Data.Call.CreateCallRecord(Now.Subtract(Globals.PurgeCalls).AddHours(-1), "01632960003", True, "Old", "", "", "", "", Data.CoreDataProvider.DataGroup, "P", 0, 0, 0)
            Dim recordings = {Guid.NewGuid(), Guid.NewGuid()}
            Dim files = recordings.Select(Function(g) Path.Combine(Globals.AudioFolder, g.ToString() & ".pcm")).ToArray()
            Directory.CreateDirectory(Globals.AudioFolder)
            Data.Recording.CreateRecordingRecord(recordings(0), Now.AddDays(-8), 5, 128000, 8000, 1)
            Data.Recording.CreateRecordingRecord(recordings(1), Now.AddDays(-1), 5, 128000, 8000, 1)
            For Each f In files
                File.WriteAllBytes(f, New Byte(99) {})
            Next
            TestSupport.OnUiThread(
                Sub()
                    Using form As New TestForm(master.Server.CallProvider, True)
                        form.Run("_TimerPurge_Elapsed", Nothing, Nothing)
                        form.Release()
                    End Using
                End Sub)
            Assert.False(File.Exists(files(0)))
            Assert.True(File.Exists(files(1)))
            Assert.Equal(0, Data.Call.GetCallRecord(oldCall).Rows.Count)
            Assert.DoesNotContain(recordings(0), Data.Recording.GetRecordingGuidsByRecordingTime(Now).Rows.Cast(Of DataRow)().Select(Function(r) CType(r(0), Guid)))
        End Using
    End Sub

    ''' <summary>Audio settings: a line's sound-card input edited in DialogAudioIOEdit is saved with its stored input mode and level.</summary>
    <Fact>
    Public Sub AudioIO_EditSavesTheChannelAndKeepsTheInputModeAndLevel()
        TestSupport.Start()
        IniFile.SaveIniSetting(Globals.SettingsInifile, "audio", "input1", """In - Card"",0,2,,""0.5"",")
        Dim inputs As New Dictionary(Of String, AudioControl.WaveInDeviceInfo) From {{"In - Card", New AudioControl.WaveInDeviceInfo With {.Details = "Card", .Channels = 2}}}
        Dim outputs As New Dictionary(Of String, AudioControl.WaveOutDeviceInfo) From {{"Out - Card", New AudioControl.WaveOutDeviceInfo With {.Details = "Card", .Channels = 2}}}
        TestSupport.OnUiThread(
            Sub()
                Using edit As New DialogAudioIOEdit("1", False, AddressOf Globals.GetDeviceParameters, AddressOf Globals.GetMohParameters, inputs, outputs)
                    edit.Show()
                    CType(edit.Controls.Find("ComboBoxInput", True).Single(), ComboBox).SelectedIndex = 1
                    CType(edit.Controls.Find("ComboBoxOutput", True).Single(), ComboBox).SelectedIndex = 0
                    CType(edit.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                End Using
            End Sub)
        Assert.Equal("""In - Card"",1,2,,""0.5"",", IniFile.GetIniSetting(Globals.SettingsInifile, "audio", "input1", ""))
    End Sub

End Class
