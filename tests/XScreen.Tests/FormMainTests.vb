Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports PhoneBOX.Audio
Imports WeifenLuo.WinFormsUI.Docking
Imports XScreen.Core

''' <summary>
''' FormMain (010) under Xvfb: the default layout opens the docks, and the handlers joined to the
''' tool bar and the call provider do their jobs. Each test owns a single-threaded UI thread.
''' </summary>
<Collection("XScreen.Core Globals")>
Public Class FormMainTests

    ''' <summary>The program's main form without its start-up (licence, network, audio); the docks are made as Load makes them.</summary>
    Private Class TestForm
        Inherits FormMain

        Public Sub New(provider As CallProvider)
            _DockableBar = New DockableBarSolo()
            _CallLogDock = New FormCallLog()
            _DirectoryDock = New FormDirectory()
            _ChatDock = New FormChat()
            _CallDetailsDock = New FormCallDetails()
            _LinesDock = New FormLines(Nothing, Nothing, Nothing, Nothing, Nothing, _DockableBar)
            _DevicesDock = CreateFormDevices()
            _CallProvider = provider
        End Sub

        Public ReadOnly Property Docks As DockContent()
            Get
                Return {_LinesDock, _DevicesDock, _CallDetailsDock, _CallLogDock, _DirectoryDock, _ChatDock, _ClockDock}
            End Get
        End Property

        Public Function Item(name As String) As ToolStripItem
            Return CType(Controls.Find("ToolStripMain", True).Single(), ToolStrip).Items.Find(name, True).Single()
        End Function

        Public Sub Run(method As String, ParamArray args As Object())
            GetType(FormMain).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Me, args)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
        End Sub
        Protected Overrides Sub InitRemotingServer(port As Integer)
        End Sub
        Protected Overrides Function CreateRemotingClient(server As String, port As Integer) As RemotingClient
            Return Nothing
        End Function
        Protected Overrides Sub InitServerDevicesFailed()
        End Sub
        Protected Overrides Function CreateFormDevices() As FormDevices
            Return New TestDevices(_DockableBar)
        End Function
        Protected Overrides Function GetLicenseId() As ILicenseId
            Return Nothing
        End Function
        Protected Overrides Sub CloseCallsOnLocalDevices()
        End Sub
        Protected Overrides Function CallExistsOnLocalDevice() As Boolean
            Return False
        End Function
    End Class

    Private Class TestDevices
        Inherits FormDevices
        Public Sub New(bar As DockableBarSolo)
            MyBase.New(bar, Nothing, Nothing)
        End Sub
        Protected Overrides Function CreateAudioDevice(virtualDevice As VirtualDevice) As AudioDevice
            Return Nothing
        End Function
    End Class


    ''' <summary>Runs the test on its own UI thread with a shown TestForm, after the test ini and database exist.</summary>
    Private Shared Sub WithForm(provider As CallProvider, test As Action(Of TestForm))
        TestSupport.Start()
        TestSupport.OnUiThread(
            Sub()
                Using form As New TestForm(provider)
                    form.Show()
                    test(form)
                End Using
            End Sub)
    End Sub

    Private Shared Function NewLine(provider As CallProvider) As VirtualLine
        Dim line As New VirtualLine("P", 1, "Line 1", "", 0, IPAddress.Loopback, 0, 0, Nothing, False, True)
        provider.Lines.Add(line.GUID, line)
        Return line
    End Function

    <Fact>
    Public Sub DefaultLayout_OpensTheDocks()
        WithForm(Nothing,
            Sub(form)
                form.Run("InitialConfig")
                form.Run("LoadDockForms", "(Default)", 6)
                Dim panel As DockPanel = CType(form.Controls.Find("DockPanelMain", True).Single(), DockPanel)
                For Each dock As DockContent In form.Docks
                    Assert.Same(panel, dock.DockPanel)
                    Assert.False(dock.IsHidden, dock.Text)
                Next
                ' The tool bar sits above the dock panel, not over it.
                Assert.True(panel.Top >= form.Controls.Find("PanelToolbars", True).Single().Bottom)
                form.ClientSize = New Drawing.Size(1200, 900)
                Assert.Equal(form.ClientSize, New Drawing.Size(panel.Right, panel.Bottom))
            End Sub)
    End Sub

    <Fact>
    Public Sub ToolBar_DumpModeAndAcceptCallsLight()
        Dim provider As New TestProvider()
        Dim line As VirtualLine = NewLine(provider)
        line.AcceptCalls = True
        WithForm(provider,
            Sub(form)
                Dim dump As ToolStripButton = CType(form.Item("ToolStripButtonDumpMode"), ToolStripButton)
                dump.Checked = True
                Assert.True(provider.DumpMode)
                dump.Checked = False
                Assert.False(provider.DumpMode)

                Dim light As ToolStripItem = form.Item("ToolStripButtonAcceptCalls")
                light.Image = Nothing
                provider.OnAcceptCallsChanged(New AcceptCallsChangedEventArgs("P", False))
                Pump()
                Assert.False(line.AcceptCalls)
                Assert.NotNull(light.Image)

                form.Item("ToolStripButtonMini").PerformClick()
                Assert.True(Application.OpenForms.OfType(Of DockableBarSolo)().Single().Visible)
                form.Item("ToolStripButtonMini").PerformClick()
                Assert.False(Application.OpenForms.OfType(Of DockableBarSolo)().Any(Function(bar) bar.Visible))
            End Sub)
    End Sub

    <Fact>
    Public Sub Provider_SwitchCallDetailsAndRecordings()
        Dim provider As New TestProvider()
        Dim line As VirtualLine = NewLine(provider)
        WithForm(provider,
            Sub(form)
                Dim callGuid As Guid = XScreen.Core.Data.Call.CreateCallRecord(Now, "01632960001", True, "Ann Caller", "Leeds", "", "", "", "Group1", "P", 0, 0, 0)
                Dim session As New TestSession()
                session.SetPhonecall(New PhonecallRecord(callGuid))
                line.AddSession(session)
                provider.OnSwitchCallDetails(line)
                Pump()
                Dim details As FormCallDetails = form.Docks.OfType(Of FormCallDetails)().Single()
                Assert.Same(session.Phonecall, details.CurrentCall)

                ' A recording made here (devices dock) and one announced by the master (provider).
                Dim editor As ToolStripDropDownButton = CType(form.Item("ToolStripButtonEditor"), ToolStripDropDownButton)
                Dim calls As New Dictionary(Of Guid, Guid) From {{line.GUID, callGuid}}
                Dim devices As FormDevices = form.Docks.OfType(Of FormDevices)().Single()
                GetType(FormDevices).GetMethod("Device_RecordingAvailableChange", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(devices,
                    {Nothing, New RecordingAvailableEventArgs(Guid.NewGuid(), Now, TimeSpan.FromSeconds(5), 64000, 8000, 1, calls)})
                Pump()
                Assert.Equal(1, editor.DropDownItems.Count)
                Assert.Contains("Ann Caller, Leeds", editor.DropDownItems(0).Text)
                Dim recording As New RecordingAvailableEventArgs(Guid.NewGuid(), Now, TimeSpan.FromSeconds(5), 64000, 8000, 1, calls)
                provider.OnCallRecordingAvailable(New CallRecordingEventArgs(callGuid, recording.RecordingGuid, Guid.Empty, recording))
                Pump()
                Assert.Equal(2, editor.DropDownItems.Count)
            End Sub)
    End Sub

End Class
