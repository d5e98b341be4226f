Imports System.Net
Imports System.Threading
Imports System.Windows.Forms
Imports PhoneBOX.Audio
Imports WeifenLuo.WinFormsUI.Docking
Imports XScreen.Core

' The program keeps its state in shared members (Globals, Licensing, Log) and fixed ports: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests of 010/009 share: the test ini and the SQL Server stand-in behind it, the UI thread,
''' and a call provider and session with no telephone system behind them.
''' </summary>
Public Module TestSupport

    ''' <summary>A 127.17.x.y address of this test process, for the service stand-ins.</summary>
    Public ReadOnly Address As String = String.Format("127.17.{0}.{1}", Process.GetCurrentProcess().Id \ 250 Mod 250 + 1, Process.GetCurrentProcess().Id Mod 250 + 1)

    ''' <summary>Writes the ini that every stand-in is reached through and starts the SQL stand-in, once, before Globals reads it.</summary>
    Public ReadOnly Database As New Lazy(Of SqlServerStandIn.TdsServer)(
        Function()
            Directory.CreateDirectory(TestApplicationType.Folder)
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not Directory.Exists(Path.Combine(root, "010_XScreenCore"))
                root = Path.GetDirectoryName(root.TrimEnd("/"c))
            End While
            Dim sql As New SqlServerStandIn.TdsServer(New SqlServerStandIn.SqlEngine(Path.Combine(root, "010_XScreenCore/src/Data/Schema.sql"), Path.Combine(TestApplicationType.Folder, "calls.db")), 0)
            sql.Start()
            File.WriteAllLines(TestApplicationType.IniFile, {
                "[data]", "calldb=server=127.0.0.1," & sql.Port & ";database=Solo;User Id=sa;Password=x;Connection Timeout=5",
                "[licensing]", "url=http://" & Address & ":8017/sololicense.asmx",
                "[smtp]", "server=" & Address, "emailFrom=studio@example.org", "prizeWinnerEmail=prizes@example.org",
                "[regional]", "AreaCode=20", "ipLookupUrl=http://" & Address & ":8018/ip", "geoLookupUrl=http://" & Address & ":8018/ip_query.php?ip={0}"})
            Return sql
        End Function)

    Public Sub Start()
        Dim sql As SqlServerStandIn.TdsServer = Database.Value
    End Sub

    ''' <summary>Runs a test on its own single-threaded UI thread and rethrows what it threw.</summary>
    Public Sub OnUiThread(test As Action)
        Dim failure As Exception = Nothing
        Dim ui As New Thread(
            Sub()
                Try
                    test()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(ui.Join(TimeSpan.FromMinutes(2)), "UI thread hung")
        If failure IsNot Nothing Then Throw New Exception("on the UI thread", failure)
    End Sub

    ''' <summary>Runs what handlers queued with BeginInvoke.</summary>
    Public Sub Pump()
        For i As Integer = 1 To 10
            Application.DoEvents()
        Next
    End Sub

End Module

''' <summary>A call provider with no telephone system behind it: it only raises its events.</summary>
Public Class TestProvider
    Inherits CallProvider
    Public Sub New()
        MyBase.New(Nothing)
    End Sub
    Public Overrides Sub Answer(line As Guid, device As Guid, localAudioEndpoint As IPEndPoint, mappedAudioEndpoint As IPEndPoint)
    End Sub
    Public Overrides Sub Dial(deviceGuid As Guid, lineGuid As Guid, number As String, localAudioEndpoint As IPEndPoint, mappedAudioEndpoint As IPEndPoint, DialResult As DialResultDelegate, codec As CodecDefinition)
    End Sub
    Public Overrides Sub HoldLine(line As Guid)
    End Sub
    Public Overrides Sub UnHold(line As Guid, device As Guid, localAudioEndpoint As IPEndPoint, mappedAudioEndpoint As IPEndPoint)
    End Sub
    Public Overrides Sub DropCall(phonecallSessionGuid As Guid)
    End Sub
    Public Overrides Sub LockCall(phonecallSessionGuid As Guid)
    End Sub
    Public Overrides Sub SendDTMF(key As Char, line As Integer, device As VirtualDevice)
    End Sub
    Public Overrides Sub Chat(guid As Guid, sender As String, name As String, text As String)
    End Sub
    Public Overrides Sub SetAcceptCalls(e As AcceptCallsChangedEventArgs)
    End Sub
    Public Overrides Sub CallLogEntryChanged(callGuid As Guid, SendingBuddyGuid As Guid, propertyName As CallLogEventArgs.PropertyType, propertyValue As String)
    End Sub
    Public Overrides Sub Transfer(sourceLineGuid As Guid, destinationDeviceGuid As Guid, localAudioEndpoint As IPEndPoint, mappedAudioEndpoint As IPEndPoint)
    End Sub
    Public Overrides ReadOnly Property SoloGroup As String = "Group1"
    Public Overrides Sub DirectoryEntryChanged(e As DirectoryEntryEventArgs)
    End Sub
    Public Overrides Sub MakeDemoCall(number As String)
    End Sub
    Public Overrides Sub PurgeAudioRecordings()
    End Sub
    Public Overrides Sub RequestAudio(recordingGuid As Guid, callGuid As Guid)
    End Sub
    Public Overrides Function ScreenButtonVisible() As Boolean
        Return False
    End Function
    Public Overrides Function CallProviderDirectoryEntries() As List(Of CallProviderAddressBookEntry)
        Return New List(Of CallProviderAddressBookEntry)
    End Function
    Public Overrides Function CallProviderDirectoryName() As String
        Return ""
    End Function
    Public Overrides Function CallProviderLevels() As String()
        Return {}
    End Function
    Public Overrides Sub AddCallProviderDirectoryEntry(toAdd As CallProviderAddressBookEntry)
    End Sub
    Public Overrides Sub UpdateCallProviderDirectoryEntry(toUpdate As CallProviderAddressBookEntry)
    End Sub
    Public Overrides Sub DeleteCallProviderDirectoryEntry(toDelete As Integer)
    End Sub
    Public Overrides ReadOnly Property DemoMode As Boolean = False
End Class

Public Class TestSession
    Inherits PhonecallSession
    Public Sub New(Optional established As Boolean = True)
        MyBase.New(Now, True, established, "", "P", 1)
    End Sub
    Protected Overrides ReadOnly Property ProviderJitter As TimeSpan = TimeSpan.Zero
End Class

''' <summary>
''' The XScreen product as the tests run it: Globals' shared constructor finds this class (the only
''' IApplicationType in the test assembly); its ini and licence file are in a temp folder.
''' </summary>
Public Class TestApplicationType
    Implements IApplicationType
    Public Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "XScreenTests-" & Process.GetCurrentProcess().Id)
    Public Shared ReadOnly IniFile As String = Path.Combine(Folder, "XScreen.ini")

    Public ReadOnly Property SettingsFileName As String = IniFile Implements IApplicationType.SettingsFileName
    Public ReadOnly Property SettingsInifile As String = IniFile Implements IApplicationType.SettingsInifile
    Public ReadOnly Property SettingsKey As String = "xscreen" Implements IApplicationType.SettingsKey
    Public ReadOnly Property LicenseExtension As String = ".XSLIC" Implements IApplicationType.LicenseExtension
    Public ReadOnly Property LicenseFile As String = Path.Combine(Folder, "XScreen.XSLIC") Implements IApplicationType.LicenseFile
    Public ReadOnly Property Title As String = "XScreen" Implements IApplicationType.Title
    Public ReadOnly Property CallProviderType As IApplicationType.CallProvider = IApplicationType.CallProvider.Vx Implements IApplicationType.CallProviderType
    Public ReadOnly Property DataProviderType As IApplicationType.DataProvider = IApplicationType.DataProvider.SQLServer Implements IApplicationType.DataProviderType
    Public ReadOnly Property VxBasedCallProvider As Boolean = True Implements IApplicationType.VxBasedCallProvider
    Public ReadOnly Property NxBasedCallProvider As Boolean = False Implements IApplicationType.NxBasedCallProvider
    Public ReadOnly Property Flavour As IApplicationType.FunctionalityFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Implements IApplicationType.Flavour
    Public ReadOnly Property DBFileName As String = "XScreen.accdb" Implements IApplicationType.DBFileName
    Public ReadOnly Property CallProviderName As String = "vx" Implements IApplicationType.CallProviderName
    Public ReadOnly Property NextButtonVisible As Boolean = True Implements IApplicationType.NextButtonVisible
    Public ReadOnly Property RecordingButtonVisible As Boolean = True Implements IApplicationType.RecordingButtonVisible
    Public ReadOnly Property DelayDumpButtonVisible As Boolean = True Implements IApplicationType.DelayDumpButtonVisible
    Public ReadOnly Property LockCallButtonVisible As Boolean = True Implements IApplicationType.LockCallButtonVisible
    Public ReadOnly Property SplashIcon As Drawing.Icon = Nothing Implements IApplicationType.SplashIcon
    Public ReadOnly Property SplashBackground As Drawing.Image = Nothing Implements IApplicationType.SplashBackground
    Public ReadOnly Property ToolStripLogo As Drawing.Image = XScreen.Core.My.Resources.PB_logo Implements IApplicationType.ToolStripLogo
    Public ReadOnly Property LivewireStreamMethod As IApplicationType.LivewireStreamMethodType = IApplicationType.LivewireStreamMethodType.None Implements IApplicationType.LivewireStreamMethod
End Class

''' <summary>
''' The program's main form without its start-up (licence, network, audio): the docks are made as Load
''' makes them. With audio, the devices dock gives every device an audio device of the stand-in.
''' </summary>
Public Class TestForm
    Inherits FormMain

    Private ReadOnly _Audio As Boolean

    Public Sub New(provider As CallProvider, Optional audio As Boolean = False)
        _Audio = audio
        _DockableBar = New DockableBarSolo()
        _CallLogDock = New FormCallLog()
        _DirectoryDock = New FormDirectory()
        _ChatDock = New FormChat()
        _CallDetailsDock = New FormCallDetails()
        _LinesDock = New FormLines(Nothing, Nothing, Nothing, Nothing, Nothing, _DockableBar)
        _DevicesDock = CreateFormDevices()
        _DevicesDock.CallProvider = provider
        _CallProvider = provider
        _CallLogDock.Handle.ToInt64()   ' as when the layout shows the docks: the call log takes BeginInvoke
    End Sub

    Public ReadOnly Property Docks As DockContent()
        Get
            Return {_LinesDock, _DevicesDock, _CallDetailsDock, _CallLogDock, _DirectoryDock, _ChatDock, _ClockDock}
        End Get
    End Property

    Public ReadOnly Property Clock As ClockDock
        Get
            Return _ClockDock
        End Get
    End Property

    Public ReadOnly Property Panel As DockPanel
        Get
            Return CType(Controls.Find("DockPanelMain", True).Single(), DockPanel)
        End Get
    End Property

    Public Function Item(name As String) As ToolStripItem
        Return CType(Controls.Find("ToolStripMain", True).Single(), ToolStrip).Items.Find(name, True).Single()
    End Function

    Public ReadOnly Property Editor As ToolStripDropDownButton
        Get
            Return CType(Item("ToolStripButtonEditor"), ToolStripDropDownButton)
        End Get
    End Property

    ''' <summary>Lets go of the provider, whose events the form would otherwise still take after it is closed.</summary>
    Public Sub Release()
        _CallProvider = Nothing
    End Sub

    Public Sub Run(method As String, ParamArray args As Object())
        GetType(FormMain).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Me, args)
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
        Return New TestDevices(_DockableBar, _Audio)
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

Public Class TestDevices
    Inherits FormDevices

    Private ReadOnly _Audio As Boolean

    Public Sub New(bar As DockableBarSolo, audio As Boolean)
        MyBase.New(bar, Nothing, Nothing)
        _Audio = audio
    End Sub

    Protected Overrides Function CreateAudioDevice(virtualDevice As VirtualDevice) As AudioDevice
        Return If(_Audio, New AudioDevice("Device " & virtualDevice.OwnerIndex, Globals.AudioFolder, 16, 8000, 1), Nothing)
    End Function
End Class
