' Holds application-wide state as shared members: most read-only properties forward to an
' application-type object built by a factory, and other settings are read once from the INI file
' into ReadOnly fields in the shared constructor. The shared constructor runs before first use of
' any member and assigns the application type first, because SettingsInifile and SettingsKey
' depend on it; it logs rather than rethrows failures, leaving later fields at their defaults.
' Other state is filled on demand: Init loads cursors and fonts, SetLocalIp must precede
' InitAudioControl because the engine takes LocalIp, SIP clients are cached per port, and
' SetCodecs fills the codec list.
Imports System
Imports System.Collections.Generic
Imports PhoneBOX.Audio
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports System.Drawing.Text
Imports System.Drawing
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports WeifenLuo.WinFormsUI.Docking
Imports VelroTo.SIP
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Text

Public NotInheritable Class Globals

    ''' <summary>
    ''' Every forwarding property below reads this object; if the factory call in the shared
    ''' constructor throws, it stays Nothing and those properties fail with NullReferenceException.
    ''' </summary>
    Private Shared ApplicationType As IApplicationType
    ''' <summary>
    ''' The private constructor means the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property SettingsFileName() As String
        Get
            Return ApplicationType.SettingsFileName
        End Get
    End Property

    Public Shared ReadOnly Property SettingsKey() As String
        Get
            Return ApplicationType.SettingsKey
        End Get
    End Property

    Public Shared ReadOnly Property DataProvider() As IApplicationType.DataProvider
        Get
            Return ApplicationType.DataProviderType
        End Get
    End Property

    Public Shared ReadOnly Property ApplicationFlavour() As IApplicationType.FunctionalityFlavour
        Get
            Return ApplicationType.Flavour
        End Get
    End Property

    Public Shared ReadOnly Property LicenseExtension() As String
        Get
            Return ApplicationType.LicenseExtension
        End Get
    End Property

    Public Shared ReadOnly Property LicenseFile() As String
        Get
            Return ApplicationType.LicenseFile
        End Get
    End Property

    Public Shared ReadOnly Property ApplicationTitle() As String
        Get
            Return ApplicationType.Title
        End Get
    End Property

    Public Shared ReadOnly Property CallProvider() As IApplicationType.CallProvider
        Get
            Return ApplicationType.CallProviderType
        End Get
    End Property


    Public Shared ReadOnly Property SplashBackground() As System.Drawing.Image
        Get
            Return ApplicationType.SplashBackground
        End Get
    End Property


    Public Shared ReadOnly Property SplashIcon() As System.Drawing.Icon
        Get
            Return ApplicationType.SplashIcon
        End Get
    End Property

    Public Shared ReadOnly Property ToolStripLogo() As System.Drawing.Image
        Get
            Return ApplicationType.ToolStripLogo
        End Get
    End Property

    Public Shared ReadOnly Property DBFileName() As String
        Get
            Return ApplicationType.DBFileName
        End Get
    End Property


    Public Shared ReadOnly Property SettingsInifile() As String
        Get
            Return ApplicationType.SettingsInifile
        End Get
    End Property

    Public Shared ReadOnly Property CallProviderName() As String
        Get
            Return ApplicationType.CallProviderName
        End Get
    End Property

    Public Shared ReadOnly Property NextButtonVisible() As Boolean
        Get
            Return ApplicationType.NextButtonVisible
        End Get
    End Property

    Public Shared ReadOnly Property RecordingButtonVisible() As Boolean
        Get
            Return ApplicationType.RecordingButtonVisible
        End Get
    End Property

    Public Shared ReadOnly Property DelayDumpButtonVisible() As Boolean
        Get
            Return ApplicationType.DelayDumpButtonVisible
        End Get
    End Property

    Public Shared ReadOnly Property LockButtonVisible() As Boolean
        Get
            Return ApplicationType.LockCallButtonVisible
        End Get
    End Property

    Public Shared ReadOnly Property VxBasedCallProvider() As Boolean
        Get
            Return ApplicationType.VxBasedCallProvider
        End Get
    End Property

    Public Shared ReadOnly Property NxBasedCallProvider() As Boolean
        Get
            Return ApplicationType.NxBasedCallProvider
        End Get
    End Property


    Public Shared ReadOnly Property LivewireStreamMethod() As IApplicationType.LivewireStreamMethodType
        Get
            Return ApplicationType.LivewireStreamMethod
        End Get
    End Property

#Region "constructor"

    Shared Sub New()

        Try

            ' Must be assigned first, because SettingsInifile and SettingsKey, used by every read
            ' below, forward to it.
            ApplicationType = ApplicationTypeFactory.CreateApplicationType()

            ' Port 0 is the default when no [remote] port is configured.
            GenericTcpRemoteInterfacePort = IniFile.GetIniSetting(SettingsInifile, "remote", "port", 0)

            AudioFolder = System.IO.Path.Combine(VelroTo.Common.Log.CommonApplicationData, "audio")

            ' Defaults to the machine name when there is no ChatName entry under the application's
            ' settings section.
            ChatName = IniFile.GetIniSetting(SettingsInifile, SettingsKey, "ChatName", My.Computer.Name)

            ExternalEditor = IniFile.GetIniSetting(SettingsInifile, "Audio", "ExternalEditor", "")

            ' ExternalEditorArguments is read only when the file named by SettingsFileName exists;
            ' otherwise it stays Nothing. Its default is a quoted {0} format placeholder.
            If File.Exists(SettingsFileName) Then
                ExternalEditorArguments = IniFile.GetIniSettingW(SettingsInifile, "Audio", "ExternalEditorArguments", """{0}""")
            End If

            EditorPlaybackDevice = IniFile.GetIniSetting(SettingsInifile, "Audio", "EditorPlaybackDevice", "")

            ' The default is 20. A negative value cannot convert to the UInteger field and would
            ' end the constructor early through the Catch.
            DefaultPacketSize = IniFile.GetIniSetting(SettingsInifile, "rtp", "defaultPacketSize", 20)

            ' Only the exact text 1 enables these flags; any other value, such as true, leaves
            ' them False.
            Demo = IniFile.GetIniSetting(SettingsInifile, SettingsKey, "demo", "0") = "1"

            OutputDebugAudio = IniFile.GetIniSetting(SettingsInifile, "Audio", "DebugAudio", "0") = "1"

            ' Lite licences get a fixed six-hour retention regardless of the INI. Otherwise
            ' purgeCallsDays applies, defaulting to 1000 days, so a setting of 30 gives
            ' TimeSpan.FromDays(30).
            If Licensing.Lite Then
                PurgeCalls = TimeSpan.FromHours(6)
            Else
                Dim purge As Integer = IniFile.GetIniSetting(SettingsInifile, "data", "purgeCallsDays", 1000)
                ' Zero maps to TimeSpan.MinValue, which serves as the marker for an infinite
                ' interval, as the log line states.
                If purge = 0 Then
                    PurgeCalls = System.TimeSpan.MinValue
                    Log.General.WriteLine("Call log purge interval set to infinite")
                Else
                    PurgeCalls = System.TimeSpan.FromDays(purge)
                End If

            End If

            AutoAnswer = IniFile.GetIniSetting(SettingsInifile, SettingsKey, "AutoAnswer", "0") = "1"


        Catch ex As Exception
            ' Any exception is logged and swallowed, so fields after the failing read keep their
            ' default values instead of preventing the type from loading.
            Log.General.WriteError(ex.ToString)
        End Try

    End Sub

#End Region


#Region "Max devices/mohs"
    Public Shared ReadOnly Property Devices() As Integer
        Get
            ' Read from the INI on every access. Values above the licensed maximum or below zero
            ' fall back to the maximum: with a limit of 8, a setting of 12 or -1 gives 8, while 0
            ' gives 0.
            Dim value As Integer = IniFile.GetIniSetting(SettingsInifile, "audio", "devices", Licensing.MaxDevices)
            If value > Licensing.MaxDevices OrElse value < 0 Then
                ' cope with splashscreen
                Return Licensing.MaxDevices
            Else
                Return value
            End If
        End Get
    End Property

    Public Shared ReadOnly Property MOHs() As Integer
        Get
            ' A buddy instance never has music-on-hold sources.
            If IsBuddy Then Return 0
            Dim value As Integer = IniFile.GetIniSetting(SettingsInifile, "audio", "mohs", Licensing.MaxMOH)
            ' Only values above the licensed maximum are clamped: with a limit of 4, a setting of
            ' 6 gives 4 and 2 gives 2.
            If value > Licensing.MaxMOH Then
                Return Licensing.MaxMOH
            Else
                Return value
            End If
        End Get
    End Property

#End Region


    Public Const NOPASSWORDHASH As String = "rYenPUSrhz5kFBARifvBHctvyIIBL/lHpmS+CLPVlL4IN+SWsGFF1bVN2hUsHfRFuCZOA73vfjiz+mWm5vxJHxgup6MiE0VkpVaQ0cpGY7f7A83oAJs5aLZV+5V3LsjXboLUvKGj6s/eatQh5mBwpSSYjK1ZGm1KDC3bBKfbQTT="
    Public Const DEFAULTPASSWORDHASH As String = "meEb+gN94eG3z6F0R1zrjUZSnMqV87r8BPC1rRNWy9GRGgO5CNY8lYyqyE7qgVpsvMqZUO2odh2qYvr/E/dAariMPAQSJeWLe9s0NY/vsvEKuxFlMSkXvCJ38ZVbGScQxL7H21o9bVT35tvHUMi3fd0ehpzXjLPudk1ok1bww3k="
    Public Const DBPASSWORD As String = "<DB_PASSWORD>"

    Public Const ADMINRSAKEY As String = "<ADMIN_RSA_KEY_XML>"

    Public Const DEFAULTLAYOUTNAME As String = "(Default)"
    Public Const POST_LINE_BUTTON_PAUSE As String = "250"
    Public Const MaxLiteLines As Integer = 12

#Region "generic remote API"

    Public Shared ReadOnly GenericTcpRemoteInterfacePort As Integer

#End Region

#Region "Declarations"

    Public Const BuddyPort As Integer = 5050
    ''' <summary>
    ''' Generated once when the type initializes, so the value is unique to each run of the process.
    ''' </summary>
    Public Shared ReadOnly ClientGuid As Guid = Guid.NewGuid()

#End Region

#Region "utils"

    Public Shared Sub OpenUpgradeWebPage()
        ' Runs for one application flavour only; the others return without opening anything.
        If ApplicationFlavour <> IApplicationType.FunctionalityFlavour.XScreenFlavour Then Exit Sub
        ' The licence file must hold at least 255 characters, because Substring(0, 255) throws
        ' otherwise. That prefix, the licence id and the title make up the query string.
        Dim url As String = String.Format("http://www.vendor.example/Upgrade.aspx?id={0}&prodid={1}&licence={2}", Licensing.LicenseUniqueId, ApplicationTitle, My.Computer.FileSystem.ReadAllText(LicenseFile).Substring(0, 255))
        Using p As New Process
            ' Starting a process with a URL relies on shell execution to hand it to the default
            ' browser. Disposing the Process object leaves the browser running.
            p.StartInfo.FileName = url
            p.Start()
        End Using

    End Sub


    Public Shared Sub OpenUpdateWebsite(ByVal bStartup As Boolean)
        Using p As New Process
            ' One flavour downloads its installer directly and shows a message whose text depends
            ' on whether the call came at startup; the other flavours only open a download page.
            If ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                p.StartInfo.FileName = "http://download.vendor.example/unprotected/XScreenSetup.exe"
                p.Start()
                ' IIf returns Object, hence the ToString on the chosen resource string.
                VelroTo.Common.BBMessageBox.Show(IIf(bStartup, My.Resources.UpdateDownloading1, My.Resources.UpdateDownloading2).ToString, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                p.StartInfo.FileName = "http://download.vendor.example/DownloadFiles.aspx?CategoryId=30"
                p.Start()
            End If
        End Using
    End Sub

#End Region


#Region "Local IP"
    'don't let this default to the loopback otherwise the whole app will veer onto that network card
    Private Shared _LocalIp As IPAddress
    Public Shared ReadOnly Property LocalIp() As IPAddress
        Get
            ' Nothing until SetLocalIp is called; the audio engine takes this value when it is
            ' created.
            Return _LocalIp

        End Get
    End Property

    ''' <summary>
    ''' Each call replaces the address and logs the new value.
    ''' </summary>
    Public Shared Sub SetLocalIp(ByVal ip As IPAddress)
        _LocalIp = ip

        Log.General.WriteLine("Local IP set to {0}", ip)

    End Sub

#End Region
    Public Shared AudioControl As AudioControl

    ''' <summary>
    ''' Parses a comma-separated setting of the form device, channel, input type, platform, level.
    ''' Defaults are set first, and each position overrides its default only when present. An empty
    ''' setting therefore yields an empty device, channel 0, input type 1, an empty platform and
    ''' level Single.MaxValue.
    ''' </summary>
    Private Shared Sub GetWaveDeviceParameters(ByVal setting As String, ByRef inputType As Integer, ByRef platform As String, ByRef device As String, ByRef channel As Integer, ByRef level As Single)

        device = String.Empty
        channel = 0
        inputType = 1
        platform = String.Empty
        level = Single.MaxValue


        Dim commaDelimited As System.Collections.Generic.List(Of String) = SplitSettings(setting)
        If commaDelimited.Count >= 5 Then
            ' CSng and CInt throw on non-numeric text, so the numeric positions must parse under
            ' the current culture.
            level = CSng(commaDelimited(4))

        End If
        ' split the configurator item value properly without splitting quoted strings
        If commaDelimited.Count >= 4 Then
            ' An empty fourth field keeps the empty default rather than overwriting it.
            If Not String.IsNullOrEmpty(commaDelimited(3)) Then platform = commaDelimited(3)
        End If

        If commaDelimited.Count >= 3 Then inputType = CInt(commaDelimited(2))

        If commaDelimited.Count >= 2 Then channel = CInt(commaDelimited(1))
        If commaDelimited.Count >= 1 Then device = commaDelimited(0)

    End Sub


    ' provide a reliable fail-safe way of reading the item value items
    ' parse the input *value* of an audio config item, 
    Public Shared Function GetDeviceParameters(ByVal itemKey As String) As DeviceParameters

        Dim inputType As Integer = 1
        Dim result As New DeviceParameters

        Dim outputPlatform As String = Nothing
        ' Input settings are stored under input plus the key in the [audio] section, and output
        ' settings under output plus the key. A missing entry yields an empty string and therefore
        ' all defaults.
        Dim tb As String = IniFile.GetIniSetting(SettingsInifile, "audio", "input" & itemKey, "")
        ' A literal passed to a ByRef parameter receives a temporary copy, so the platform is
        ' discarded here.
        GetWaveDeviceParameters(tb, result.InputType, "", result.WaveIn, result.WaveInChannel, result.InputLevel)
        tb = IniFile.GetIniSetting(SettingsInifile, "audio", "output" & itemKey, "")
        ' For output only device and channel are kept: the literal 0 arguments and the local
        ' outputPlatform receive values that are then discarded.
        GetWaveDeviceParameters(tb, 0, outputPlatform, result.WaveOut, result.WaveOutChannel, 0)
        Return result

    End Function

    Public Shared Function GetMohParameters(ByVal itemKey As String) As MohParameters

        Dim inputType As Integer = 1
        Dim result As New MohParameters
        ' Reads only the input side, from moh plus the key in [audio]; the platform is discarded
        ' just as in GetDeviceParameters.
        Dim tb As String = IniFile.GetIniSetting(SettingsInifile, "audio", "moh" & itemKey, "")

        GetWaveDeviceParameters(tb, result.InputType, "", result.WaveIn, result.WaveInChannel, result.InputLevel)

        Return result

    End Function

    ' split text into comma delimited components excluding quoted strings
    Public Shared Function SplitSettings(ByVal text As String) As List(Of String)

        Dim stringBuilder As New StringBuilder

        Dim inQuote As Boolean
        Dim result As New List(Of String)
        ' Double quotes toggle quoted mode and are dropped from the output, and a comma splits
        ' only outside quotes. For example, a,"b,c",d gives the three items a, b,c and d, and
        ' x"y"z gives xyz.
        For Each c As Char In text.ToCharArray
            If c = """"c Then
                If inQuote Then
                    inQuote = False
                Else
                    inQuote = True
                End If
            ElseIf c = ","c AndAlso Not inQuote Then

                result.Add(stringBuilder.ToString)
                inQuote = False
                stringBuilder = New StringBuilder

            Else
                stringBuilder.Append(c)
            End If

        Next

        ' The last segment is always added, so n unquoted commas give n+1 items and an empty
        ' string gives one empty item. A Nothing argument fails at ToCharArray.
        result.Add(stringBuilder.ToString)


        Return result
    End Function

    Private Shared _SipClients As New Dictionary(Of Integer, SIPClient)

    ''' <summary>
    ''' Keeps one client per port, created on first request and returned again on every later
    ''' request for that port.
    ''' </summary>
    Public Shared Function GetSipClient(ByVal port As Integer) As SIPClient

        Dim existing As SIPClient = Nothing

        ' local/extension (non-route)
        If _SipClients.TryGetValue(port, existing) Then Return existing

        ' need a client....
        existing = New SIPClient(port)

        ' Add cannot collide here because TryGetValue has just missed this port.
        _SipClients.Add(port, existing)

        Return existing

    End Function

    Public Shared Function GetSipClients() As SIPClient()

        ' Returns a snapshot copy. With no clients, Count - 1 is -1, which declares a zero-length
        ' array.
        Dim clients(_SipClients.Count - 1) As SIPClient
        _SipClients.Values.CopyTo(clients, 0)
        Return clients

    End Function

    Public Shared Sub ClearSipClients()

        ' Each client is closed before the cache is emptied, so a later GetSipClient builds a
        ' fresh client for the port.
        For Each sip As SIPClient In _SipClients.Values
            sip.Close()
        Next

        _SipClients.Clear()

    End Sub

#Region "additional codecs"
    Private Shared _SupportedCodecs As New List(Of CodecDefinition.Codecs)

    Public Shared ReadOnly Property SupportedCodecs() As List(Of CodecDefinition.Codecs)
        Get
            ' Returns the live list rather than a copy, so changes made by one caller are seen by
            ' all.
            Return _SupportedCodecs
        End Get
    End Property

    Public Shared Sub SetCodecs()

        ' HD licences put the wideband and linear codecs first, ahead of PCMA and PCMU, which
        ' every licence gets. Each call appends again, so a second call duplicates the entries.
        If Licensing.HD Then
            _SupportedCodecs.Add(CodecDefinition.Codecs.L1632000)
            _SupportedCodecs.Add(CodecDefinition.Codecs.G722)
            _SupportedCodecs.Add(CodecDefinition.Codecs.L168000)
            _SupportedCodecs.Add(CodecDefinition.Codecs.L1644000)
            _SupportedCodecs.Add(CodecDefinition.Codecs.L1648000)
            _SupportedCodecs.Add(CodecDefinition.Codecs.L1688200)
        End If
        _SupportedCodecs.Add(CodecDefinition.Codecs.PCMA)
        _SupportedCodecs.Add(CodecDefinition.Codecs.PCMU)

    End Sub


#End Region


    <DllImport("USER32.DLL", CharSet:=CharSet.Unicode)> _
    Public Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("USER32.DLL")> _
    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' The handle must belong to a control created in this process; otherwise Control.FromHandle
    ''' returns Nothing and the call chain fails.
    ''' </summary>
    Public Shared Sub BringToFront(ByVal handle As IntPtr)

        ' Activates the window through Windows Forms: USER32 does not exist under Mono.
        Control.FromHandle(handle).FindForm().Activate()

    End Sub

#Region "mouse cursors"

    Public Shared routeCursor As System.Windows.Forms.Cursor
    Public Shared hangUpCursor As System.Windows.Forms.Cursor
    Public Shared lockCursor As System.Windows.Forms.Cursor
    Public Shared forbiddenCursor As System.Windows.Forms.Cursor
    Public Shared dialCursor As System.Windows.Forms.Cursor

    Public Shared IsBuddy As Boolean

    Public Shared Sub Init(ByVal type As System.Type)

        ' Each cursor is loaded from an embedded resource located through the base type of the
        ' given type. The icons must therefore be embedded under that type's namespace in its
        ' assembly.
        routeCursor = New Cursor(type.BaseType, "phone_redirect.ico")
        forbiddenCursor = New Cursor(type.BaseType, "forbidden.ico")
        hangUpCursor = New Cursor(type.BaseType, "phone_hang_up.ico")
        lockCursor = New Cursor(type.BaseType, "lock.ico")
        dialCursor = New Cursor(type.BaseType, "phone_dial.ico")

        ' these are static properties so shared between applications
        ' guess what someone's going to try and install 2 XScreens on the same machine? This would
        ' break the layout (heh)

        Dim docknavfont As New Font("Arial", 20, FontStyle.Bold, GraphicsUnit.Pixel)

        ' These font properties are static in the docking library, so one Font instance applies to
        ' every auto-hide strip, pane strip and caption in the process.
        WeifenLuo.WinFormsUI.Docking.VS2005AutoHideStrip.TextFont = docknavfont
        WeifenLuo.WinFormsUI.Docking.VS2005DockPaneCaption.TextFont = docknavfont
        WeifenLuo.WinFormsUI.Docking.VS2005DockPaneStrip.TextFont = docknavfont

        ' Creates the folder computed in the shared constructor under the common application data
        ' path.
        If Not System.IO.Directory.Exists(AudioFolder) Then
            System.IO.Directory.CreateDirectory(AudioFolder)
        End If

    End Sub

#End Region

    Public Shared ReadOnly DefaultPacketSize As UInteger

    ''' <summary>
    ''' Delegates to InitMediaSuiteEngine, which builds a new engine on each call.
    ''' </summary>
    Public Shared Function InitAudioControl(ByVal hwnd As IntPtr, ByVal buddy As Boolean, ByVal maxDevices As Integer) As AudioControl

        Return InitMediaSuiteEngine()

    End Function

    Private Shared Function InitMediaSuiteEngine() As AudioControl

        ' RTP ports default to 5070 through 5099, and payload 8 from the INI is converted to the
        ' RTPAVPProfile enumeration.
        Dim rtpLow As Integer = IniFile.GetIniSetting(SettingsInifile, "rtp", "rtpLowPort", 5070)
        Dim rtpHigh As Integer = IniFile.GetIniSetting(SettingsInifile, "rtp", "rtpHighPort", 5099)
        Dim payload As PhoneBOX.Audio.RTPAVPProfile = IniFile.GetIniSetting(SettingsInifile, "audio", "payload", 8)
        Dim buffers As Integer = IniFile.GetIniSetting(SettingsInifile, "audio", "WaveInMaxBuffers", 3)

        ' Buffer and prefetch timings are stored as millisecond counts and converted to TimeSpan
        ' here. LocalIp must already be set, because the engine receives it at construction.
        Dim baseControl As New MediaSuite.AudioControlMediaSuite(rtpLow, rtpHigh, payload, DefaultPacketSize, LocalIp, _
                                                                 TimeSpan.FromMilliseconds(IniFile.GetIniSetting(SettingsInifile, "audio", "WaveOutMaxBufferSize", 100)), _
                                                                 TimeSpan.FromMilliseconds(IniFile.GetIniSetting(SettingsInifile, "audio", "WaveOutPrequeue", 20)), _
                                                                 TimeSpan.FromMilliseconds(IniFile.GetIniSetting(SettingsInifile, "audio", "WaveInBufferSize", 50)), _
                                                                 buffers, _
                                                                 TimeSpan.FromMilliseconds(IniFile.GetIniSetting(SettingsInifile, "audio", "WaveInPrefetch", 10)), _
                                                                 IniFile.GetIniSetting(SettingsInifile, "audio", "AsioDriver", ""), _
                                                                 IniFile.GetIniSetting(SettingsInifile, "audio", "AsioBufferSize", 32), False)

        Select Case ApplicationFlavour
            Case IApplicationType.FunctionalityFlavour.SoloFlavour
                ' disable preloading (TERRIBLE for VMs) until there's a better way of doing it 
                ' (no opus encoder gives a 15 sec pause on startup when instantiating this!)
                baseControl.PreloadEncoder()
        End Select

        ' Runs for every flavour, after the optional encoder preload.
        baseControl.PreloadRTPFrame()

        Return baseControl

    End Function


    Public Shared SignalRestart As Boolean

    Private Shared _SplashScreen As SplashScreen
    Public Shared Property SplashScreen() As SplashScreen


        Get
            Return _SplashScreen
        End Get
        Set(value As SplashScreen)
            _SplashScreen = value
        End Set
    End Property

    Private Shared _ringtoneWaveFile As String

    Public Shared ReadOnly Property RingtoneWaveFile() As String
        Get
            ' The path is resolved lazily and cached once it is non-empty. Only the Solo flavour
            ' or a Vx-based provider resolves a path; otherwise the value stays Nothing and the
            ' check repeats on each access.
            If String.IsNullOrEmpty(_ringtoneWaveFile) Then

                If ApplicationFlavour = IApplicationType.FunctionalityFlavour.SoloFlavour OrElse VxBasedCallProvider Then


                    _ringtoneWaveFile = IniFile.GetIniSetting(SettingsInifile, "files", "outboundringtone", Application.StartupPath & "\audio\defaultringtone.wav")

                    ' A missing file is logged, but its path is still cached and returned, so the
                    ' error appears only once per process.
                    If Not File.Exists(_ringtoneWaveFile) Then
                        Log.General.WriteError("Ringtone wav not found: {0} - check the configuration or audio folder in case file has been deleted", _ringtoneWaveFile)
                    End If
                End If

            End If
            Return _ringtoneWaveFile
        End Get
    End Property
    ''' <summary>
    ''' Looks up the resource set with the given base name in the assembly that contains FormMain.
    ''' </summary>
    Public Shared ReadOnly ResourceManager As New System.Resources.ResourceManager("XScreen.Core.Resources", GetType(FormMain).Assembly)

#Region "paths"

    ''' <summary>
    ''' The fields in this region are assigned only in the shared constructor.
    ''' </summary>
    Public Shared ReadOnly AudioFolder As String

    Public Shared ReadOnly ChatName As String

    Public Shared ReadOnly ExternalEditor As String
    Public Shared ReadOnly ExternalEditorArguments As String
    Public Shared ReadOnly EditorPlaybackDevice As String

    Public Shared ReadOnly Demo As Boolean, OutputDebugAudio As Boolean
    Public Shared ReadOnly AutoAnswer As Boolean

    Public Shared ReadOnly PurgeCalls As TimeSpan

#End Region

#Region "path/filename helpers"


    Public Shared Function IniPath(ByVal filenameNoExt As String) As String

        ' Appends .ini to the name inside the common application data folder, so layout becomes
        ' layout.ini there; callers pass the name without an extension.
        Return String.Format("{0}\{1}.ini", VelroTo.Common.Log.CommonApplicationData, filenameNoExt)

    End Function

    Public Shared Function DataPath() As String

        ' The trailing backslash lets callers append a file name directly.
        Return String.Format("{0}\", Log.CommonApplicationData)

    End Function

#End Region

End Class
