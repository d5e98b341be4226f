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
                form.Run("LoadDockForms", "(Default)", 6)
                provider.OnSwitchCallDetails(line)
                Pump()
                Dim details As FormCallDetails = form.Docks.OfType(Of FormCallDetails)().Single()
                Assert.Same(session.Phonecall, details.CurrentCall)
                ' A name typed in goes to the VX as the line's comment, and the VX reports the line back: the typing stays in Name.
                Dim name As Control = details.Controls.Find("TextBoxName", True).Single()
                Assert.True(name.Focus())
                provider.OnSwitchCallDetails(line)
                Pump()
                Assert.True(name.Focused)
                ' So does a refresh of its line within 15 s of the click that answered it, as each report of a buddy softphone's call brings.
                Dim visual As New VisualLine(line)
                GetType(VisualLine).GetField("_clickTime", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(visual, Now)
                form.Run("Line_Active", visual, EventArgs.Empty)
                Assert.True(name.Focused)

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
