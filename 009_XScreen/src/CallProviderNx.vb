' Connects to an NX unit at an IP address from the settings file and presents its lines and
' hybrids to CallProviderServer as virtual lines and devices. The constructor blocks on an
' AutoResetEvent until one of two things signals it: the AttachedSession0 handler on success, or a
' cancelled show or director dialog. Those dialogs run on the owner form through Invoke when the
' show and director lists arrive. Requests such as answer, dial, hold, transfer and drop become
' button presses posted to the DIRECTOR or TALENT node. LineState events come back through
' ProcessLineState, which maps each line's column state onto its session, its line state and the
' device that owns it.
Imports XScreen.Core
Imports System.Net
Imports System.Threading
Imports System.Runtime.InteropServices
Imports AldeBex
Imports PhoneBOX.Audio
Imports VelroTo.Common.Settings

Public Class CallProviderNx
    Inherits CallProviderServer
#Region " Private "
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to its events. It is disposed and set
    ''' to Nothing on construction failure and in Close.
    ''' </summary>
    Private WithEvents _Nx As Nx

    ''' <summary>
    ''' Set by _Nx_Attached on success, or by SelectNxShow and SelectNxDirector when the user
    ''' cancels. The constructor waits on it with no timeout.
    ''' </summary>
    Private _Attached As New AutoResetEvent(False)
    ''' <summary>
    ''' Read only after _Attached is signalled. It tells a real attachment apart from a cancelled
    ''' dialog, which leaves it False.
    ''' </summary>
    Private _AttachSuccess As Boolean
    ''' <summary>
    ''' True only when a named director was picked in SelectNxDirector; attaching as talent, or
    ''' having no directors, leaves it False. It gates director buttons, screening pushes and
    ''' creation of the director device.
    ''' </summary>
    Private _HasHandset As Boolean
    ''' <summary>
    ''' Serves as the parent of the selection dialogs and as the control whose Invoke marshals them
    ''' onto its thread.
    ''' </summary>
    Private _Owner As Form

    ''' <summary>
    ''' Name of the show connected in SelectNxShow, returned by ProviderSpecificParameter.
    ''' </summary>
    Private _NxShow As String
    Private _DirectorName As String
    ''' <summary>
    ''' FreeAccess when the chosen director's entry in _Nx.Directors is True, Locking when it is
    ''' False. Several methods branch on it even when no director was chosen.
    ''' </summary>
    Private _DirectorMode As CallProvider.HandsetOperationMode
    Private _NxIPAddress As IPAddress

    ''' <summary>
    ''' Line most recently reported by the LineSieze event; received dial keys are echoed onto it.
    ''' ProcessLineState clears it when that line goes idle, busy-all or invalid.
    ''' </summary>
    Private _siezedLine As NxLine
    ''' <summary>
    ''' Dial keys accumulated since the last session was created on any line. ProcessLineState
    ''' empties it whenever it creates a new session.
    ''' </summary>
    Private _keyPressQueue As New Queue(Of Char)

#End Region

    ''' <summary>
    ''' Reads address, user and password from the "xscreen" section, creates the Nx object, requests
    ''' the show list and waits until attachment finishes or is cancelled. A missing or unparsable
    ''' address throws ApplicationException. A cancelled dialog or mode choice throws
    ''' OperationCanceledException, and a COMException becomes a CallProviderException naming the
    ''' address. If the list events arrive on another thread, Invoke has to run the dialogs on
    ''' _Owner's thread, so that thread must not be the one blocked here.
    ''' </summary>
    Sub New(ByVal owner As Form, ByVal dialResult As CallProvider.DialResultDelegate)
        MyBase.New(dialResult)

        _Owner = owner

        ' In buddy mode the splash screen is not updated.
        If Globals.IsBuddy = False Then SplashScreen.SetProgress(String.Format("Connecting to {0}", Globals.CallProviderName.ToUpper))

        Dim address = IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "address", "")

        If String.IsNullOrEmpty(address) Then _
                                        Throw New ApplicationException(String.Format("The address of the NX must be specified in {0} - [nx] address=?", Globals.SettingsInifile))

        Dim nxAddress As IPAddress = Nothing

        ' TryParse accepts only a literal address, so a host name in the setting ends up here.
        If IPAddress.TryParse(address, nxAddress) = False Then Throw New ApplicationException("The NX IP address could not be parsed")

        _NxIPAddress = nxAddress

        Try
            _Nx = New Nx(_NxIPAddress, IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "user", "user"), IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "password", ""))

            ' The show-list reply leads to SelectNxShow, and the director-list reply to
            ' SelectNxDirector. Either may signal _Attached on cancel; AttachedSession0 signals it
            ' on success.
            _Nx.GetShows()

            If Not _Attached.WaitOne() Then Throw New ApplicationException("Failed to attach to NX")

            ' A cancelled show or director dialog leaves _AttachSuccess False.
            If Not _AttachSuccess Then Throw New OperationCanceledException

            If Not SelectTalentOrProducerMode(Core.My.Resources.Resources.NxIcon) Then Throw New OperationCanceledException

        Catch nxComException As COMException
            ' The Nx object is released before the failure is reported, so a failed constructor
            ' leaves no open connection behind.
            If _Nx IsNot Nothing Then _Nx.Dispose()
            _Nx = Nothing
            Throw New CallProviderException(String.Format(My.Resources.XScreenCallProvConnFailMessage, "NX", address))
        Catch
            If _Nx IsNot Nothing Then _Nx.Dispose()
            _Nx = Nothing
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' With a director handset, each of the three button types is posted to the DIRECTOR node, and
    ''' only DelayDump carries the up/down state. Without a handset, only NXNext is posted; the
    ''' other types are ignored.
    ''' </summary>
    Public Sub PushDirectorButton(ByVal type As NxDirectorButtonType, ByVal btnDown As Boolean)

        If _HasHandset Then

            Select Case type

                Case NxDirectorButtonType.NXNext
                    _Nx.ProducerControl.PostNextButton(NX_NODEINDEX.DIRECTOR)

                Case NxDirectorButtonType.DelayDump
                    _Nx.ProducerControl.PostDelayDumpButton(NX_NODEINDEX.DIRECTOR, btnDown)

                Case NxDirectorButtonType.Recording
                    _Nx.ProducerControl.PostRecordButton(NX_NODEINDEX.DIRECTOR)

            End Select

        Else

            If type = NxDirectorButtonType.NXNext Then _Nx.ProducerControl.PostNextButton(NX_NODEINDEX.DIRECTOR)

        End If

    End Sub

    ''' <summary>
    ''' The screen button is offered only when the director operates in Locking mode.
    ''' </summary>
    Public Overrides Function ScreenButtonVisible() As Boolean

        Return _DirectorMode = CallProvider.HandsetOperationMode.Locking

    End Function

    Friend Property DirectorName() As String
        Get
            Return _DirectorName
        End Get
        Set(ByVal value As String)
            _DirectorName = value
        End Set
    End Property

    Public Overrides ReadOnly Property ProviderSpecificParameter() As String
        Get
            Return _NxShow
        End Get
    End Property

    ''' <summary>
    ''' The base class closes first, then the Nx object is disposed, so a second Close finds it
    ''' Nothing and does nothing more.
    ''' </summary>
    Public Overrides Sub Close()
        MyBase.Close()

        If _Nx IsNot Nothing Then
            _Nx.Dispose()
            _Nx = Nothing
        End If

    End Sub

    Public Overrides Sub CreateProviders()

        SplashScreen.SetProgress(String.Format("Adding {0} lines", Globals.CallProviderName))

        Dim nxService As New NxService(_Nx.ProducerControl, 0, Me, 1, _Nx.TotalLines)

        _Providers.Add(Globals.CallProviderName, nxService)

        For Each line In _Nx.Lines.Values
            ' Lines beyond the licence count are skipped. For example, with MaxLines 4 and six
            ' switch lines, only the first four enumerated are added; the rest never receive a
            ' VirtualLine.
            If Licensing.MaxLines > _Lines.Count Then

                AddLine(line)

                ProcessLineState(line)

            End If

        Next

        MyBase.OnLinesAdded(_Nx.Lines.Count)

    End Sub

    Private Sub AddLine(ByVal nxLine As NxLine)
        Dim prov As Service = Nothing
        If _Providers.TryGetValue(Globals.CallProviderName, prov) Then
            Dim vline = New VirtualLine(prov.ProfileName, nxLine.LineNumber + 1, nxLine.LineLabel, "", 0, Globals.LocalIp, 0, 10, New Dictionary(Of String, String), nxLine.IsPriority, nxLine.Available)
            nxLine.Line = vline
            ' A line whose column state is busy-all starts out refusing calls; ProcessLineState
            ' later overwrites this from the service's AcceptCalls.
            vline.AcceptCalls = nxLine.ColumnState <> NxLine.LineState.LINE_STATE_BUSY_ALL

            vline.UpdateProviderStatus(Service.SipStatus.LineIdle, "")

            _Lines.Add(vline.GUID, vline)

            ' ClearProviders removes these same handlers.
            AddHandler vline.SessionRemoving, AddressOf Line_SessionRemoving
            AddHandler vline.PhoneCallPropertyChanged, AddressOf Line_PhonecallPropertyChanged
            AddHandler vline.SetDialingCli, AddressOf Line_SetDialingCli

            MyBase.OnLineAdded(New LineEventArgs(vline, Nothing))
        End If
    End Sub


    ''' <summary>
    ''' Reacts only to changes that carry a non-empty sending GUID. ProcessLineState raises its own
    ''' Screened changes with Guid.Empty, so the switch's own state reports are not posted back to
    ''' it.
    ''' </summary>
    Private Sub Line_PhonecallPropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs)
        If e.SendingGuid <> Guid.Empty Then

            Dim line = DirectCast(sender, VirtualLine)

            If line.HasSession Then

                Select Case e.PropertyName
                    Case CallLogEventArgs.PropertyType.Screened
                        If _HasHandset AndAlso _DirectorMode = CallProvider.HandsetOperationMode.Locking Then
                            ' Presses the line's button on the DIRECTOR node with value 1; the
                            ' minus one converts the line back to the switch's zero-based
                            ' numbering.
                            _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, 1)
                        End If

                End Select

            End If

        End If
    End Sub

    ''' <summary>
    ''' Copies the CLI onto the matching NxLine, looked up by the zero-based line number.
    ''' </summary>
    Private Sub Line_SetDialingCli(ByVal sender As Object, ByVal e As SetDialingCliEventArgs)
        Dim line = DirectCast(sender, VirtualLine)
        Dim nxLine As NxLine = _Nx.Lines(line.LineNumber - 1)
        nxLine.CLI = e.Cli
    End Sub

    ''' <summary>
    ''' Logs a Disconnected entry for the call while the session still exists; a line with no
    ''' session is ignored.
    ''' </summary>
    Private Sub Line_SessionRemoving(ByVal sender As Object, ByVal e As EventArgs)
        Dim line = DirectCast(sender, VirtualLine)

        If line.HasSession = False Then Exit Sub

        MyBase.OnCallLogEntry(New CallLogEventArgs(line.PhonecallSession.Phonecall.DbCallGuid, Globals.ClientGuid, CallLogEventArgs.Change.Disconnected))
    End Sub

    ''' <summary>
    ''' Detaches the handlers added in AddLine before clearing the lines, so discarded lines no
    ''' longer call into this provider. OnLinesCleared is raised last.
    ''' </summary>
    Public Overrides Sub ClearProviders()

        For Each line In _Lines.Values
            RemoveHandler line.SessionRemoving, AddressOf Line_SessionRemoving
            RemoveHandler line.PhoneCallPropertyChanged, AddressOf Line_PhonecallPropertyChanged
            RemoveHandler line.SetDialingCli, AddressOf Line_SetDialingCli
        Next

        _Lines.Clear()

        If _Providers IsNot Nothing Then
            For Each provider In _Providers.Values
            Next
            _Providers.Clear()
        End If

        MyBase.OnLinesCleared()
    End Sub

    ''' <summary>
    ''' Resolves the line from the session GUID and the device from that line's session, then
    ''' applies the lock rules below.
    ''' </summary>
    Public Overrides Sub LockCall(ByVal phonecallSessionGuid As Guid)

        Dim line = FindLine(phonecallSessionGuid)
        Dim device = FindDevice(line.PhonecallSession)

        LockCall(line, device)

    End Sub

    ''' <summary>
    ''' A director handset in Locking mode presses the line on DIRECTOR, passing the device's
    ''' OwnerIndex. In FreeAccess mode a handset does nothing. Any other device presses the line on
    ''' TALENT at column OwnerIndex - 1, so device 1 addresses column 0.
    ''' </summary>
    Private Overloads Sub LockCall(ByVal line As VirtualLine, ByVal device As VirtualDevice)

        If (device.Handset AndAlso _DirectorMode = CallProvider.HandsetOperationMode.Locking) Then
            _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, device.OwnerIndex)

        ElseIf (device.Handset AndAlso _DirectorMode = CallProvider.HandsetOperationMode.FreeAccess) Then
            'ignore in free access mode

        Else
            _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.TALENT, line.LineNumber - 1, device.OwnerIndex - 1)
        End If
    End Sub


    ''' <summary>
    ''' Convert.ToInt32 on a Char yields its character code, so '5' is posted as 53. The node is
    ''' DIRECTOR for a handset device and TALENT otherwise.
    ''' </summary>
    Public Overrides Sub SendDTMF(ByVal key As Char, ByVal line As Integer, ByVal device As VirtualDevice)
        If device.Handset Then
            _Nx.ProducerControl.PostDialKey(NX_NODEINDEX.DIRECTOR, Convert.ToInt32(key))

        Else
            _Nx.ProducerControl.PostDialKey(NX_NODEINDEX.TALENT, Convert.ToInt32(key))

        End If
    End Sub

    ''' <summary>
    ''' Creates the director device, allowing 1 session, only when a handset was attached. It then
    ''' creates one client device per hybrid, numbered 1 to _Nx.Hybrids, with the same numbering the
    ''' OwnerIndex - 1 column conversions assume.
    ''' </summary>
    Public Overrides Sub InitServerDevices()
        Dim deviceprefix = IniFile.GetIniSetting(Globals.SettingsInifile, "buddy", "deviceprefix", "?")
        Dim iconColor As Color

        If _HasHandset Then
            InitServerDevice(NX_NODEINDEX.DIRECTOR, Color.Aqua, 1, deviceprefix, _DirectorName, VirtualDevice.DeviceTypes.TalentOrDirector)

        End If

        For index = 1 To _Nx.Hybrids

            ' The colour cycles with the index: 1 gives green, 2 red, 3 orange. Index 4 gives 0
            ' and takes the Case Else colour, Wheat, as do 8, 12 and so on.
            Select Case index Mod 4
                Case 1
                    iconColor = Color.ForestGreen
                    Exit Select
                Case 2
                    iconColor = Color.IndianRed
                    Exit Select
                Case 3
                    iconColor = Color.DarkOrange
                    Exit Select
                Case 4
                    iconColor = Color.MediumOrchid
                    Exit Select
                Case Else
                    iconColor = Color.Wheat
                    Exit Select
            End Select

            ' Every hybrid device may hold up to twelve sessions.
            Dim maxSessions = 12

            InitServerDevice(index, iconColor, maxSessions, deviceprefix, String.Format("Hybrid {0}", index), VirtualDevice.DeviceTypes.ClientDevice)

        Next

    End Sub

    Public Overrides Sub MakeDemoCall(ByVal number As String)

    End Sub

    ''' <summary>
    ''' Returns False when no device holds the session; otherwise posts a drop and returns True.
    ''' LockCalls runs first only when the device holds more than one session. The lock manager
    ''' stays alive until the drop button has been posted and is disposed at the end of the Using
    ''' block.
    ''' </summary>
    Protected Overrides Function DropInternal(ByVal phonecall As PhonecallSession) As Boolean

        Dim device = FindDevice(phonecall)

        If device IsNot Nothing Then

            Using lockmgr = New NxLockManager()

                If device.PhonecallSessions.Count > 1 Then
                    lockmgr.LockCalls(_Nx, phonecall, device.OwnerIndex - 1)
                End If

                If device IsNot Nothing Then
                    Select Case device.OwnerIndex
                        Case NX_NODEINDEX.DIRECTOR
                            ' The director always drops at column 0; a hybrid drops at its own
                            ' column, OwnerIndex - 1.
                            _Nx.ProducerControl.PostDropButton(NX_NODEINDEX.DIRECTOR, 0)

                        Case Else
                            _Nx.ProducerControl.PostDropButton(NX_NODEINDEX.TALENT, device.OwnerIndex - 1)

                    End Select

                End If
            End Using
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Holds the call on whichever device currently owns the line's session, using column 0 for the
    ''' director and OwnerIndex - 1 for a hybrid. If no device owns it, nothing is posted.
    ''' </summary>
    Public Overrides Sub HoldLine(ByVal lineGuid As Guid)
        Dim line = _Lines.Item(lineGuid)
        Dim source = FindDevice(line.PhonecallSession)    'client

        Using nxMgr = New NxLockManager
            If source IsNot Nothing Then
                Select Case source.OwnerIndex
                    Case NX_NODEINDEX.DIRECTOR
                        nxMgr.LockCalls(_Nx, line.PhonecallSession, 0)
                        _Nx.ProducerControl.PostHoldButton(NX_NODEINDEX.DIRECTOR, 0)

                    Case Else
                        nxMgr.LockCalls(_Nx, line.PhonecallSession, source.OwnerIndex - 1)
                        _Nx.ProducerControl.PostHoldButton(NX_NODEINDEX.TALENT, source.OwnerIndex - 1)

                End Select
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Runs in two steps. First the call is held on its current device, then the line button is
    ''' pressed on the destination device. The nested Using blocks keep both lock managers alive
    ''' until the destination press has been posted.
    ''' </summary>
    Public Overrides Sub Transfer(ByVal sourceLineGuid As Guid, ByVal destinationDeviceGuid As Guid, ByVal localAudioEndpoint As IPEndPoint, ByVal mappedAudioEndpoint As IPEndPoint)

        Dim destination As VirtualDevice = Nothing
        Dim line = _Lines.Item(sourceLineGuid)
        Dim lineLocked = line.State = VirtualLine.LineState.ActiveLocked

        Dim device = FindDevice(line.PhonecallSession)    'client

        If device IsNot Nothing AndAlso device.Handset Then

            ' A call owned by the director handset is not transferred while the line is
            ' active-locked.
            If lineLocked Then Exit Sub

        End If

        Using nxMgr = New NxLockManager
            If device IsNot Nothing Then
                Select Case device.OwnerIndex

                    Case NX_NODEINDEX.DIRECTOR
                        nxMgr.LockCalls(_Nx, line.PhonecallSession, 0)
                        _Nx.ProducerControl.PostHoldButton(NX_NODEINDEX.DIRECTOR, 0)

                    Case Else
                        nxMgr.LockCalls(_Nx, line.PhonecallSession, device.OwnerIndex - 1)
                        _Nx.ProducerControl.PostHoldButton(NX_NODEINDEX.TALENT, device.OwnerIndex - 1)

                End Select
            End If

            Using destmgr = New NxLockManager

                ' If the destination GUID is unknown, only the hold step above takes place.
                If _Devices.TryGetValue(destinationDeviceGuid, destination) Then '* only two devices when launched from xscreen - one client and one server
                    'transfer call to other device '* use corresponding xscreen device - client sends call to server and vice versa

                    If destination.PhonecallSessions.Count > 0 AndAlso destination.ConferenceMode Then
                        ' Waits 300 ms before selecting the line on a destination that already
                        ' carries calls and is in conference mode.
                        Thread.Sleep(300)
                    End If

                    Select Case destination.OwnerIndex

                        Case NX_NODEINDEX.DIRECTOR

                            destmgr.LockCalls(_Nx, line.PhonecallSession, 0)

                            ' Posts one speaker press when Speaker reads False and two when it
                            ' reads True. The same sequence comes before the director's line press
                            ' in UnHold, AnswerInternal and DialInternal.
                            If _Nx.Speaker = False Then
                                _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)

                            Else
                                _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                                _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)

                            End If

                            ' The director picks up the line at column 0.
                            _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, 0)

                        Case Else
                            destmgr.LockCalls(_Nx, line.PhonecallSession, destination.OwnerIndex - 1)
                            _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.TALENT, line.LineNumber - 1, destination.OwnerIndex - 1)

                    End Select
                End If

            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Picks the held line up on the target device, with the same speaker handling for the director
    ''' as Transfer. An unknown device GUID posts nothing.
    ''' </summary>
    Public Overrides Sub UnHold(ByVal lineGuid As System.Guid, ByVal deviceGuid As System.Guid, ByVal localAudioEndpoint As IPEndPoint, ByVal mappedAudioEndpoint As IPEndPoint)
        Dim target As VirtualDevice = Nothing
        Dim line = _Lines.Item(lineGuid)
        Using nxMgr = New NxLockManager
            If _Devices.TryGetValue(deviceGuid, target) Then
                Select Case target.OwnerIndex
                    Case NX_NODEINDEX.DIRECTOR
                        nxMgr.LockCalls(_Nx, line.PhonecallSession, 0)
                        If _Nx.Speaker = False Then
                            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                        Else
                            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                        End If

                        _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, 0)

                    Case Else
                        nxMgr.LockCalls(_Nx, line.PhonecallSession, target.OwnerIndex - 1)
                        _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.TALENT, line.LineNumber - 1, target.OwnerIndex - 1)

                End Select
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The director answers through the speaker sequence and a line press at column 0. A hybrid
    ''' answers by a TALENT line press at its own column.
    ''' </summary>
    Protected Overrides Sub AnswerInternal(ByVal line As VirtualLine, ByVal phonecallSession As PhonecallSession, ByVal device As VirtualDevice, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint)
        ' call device is active device
        Select Case device.OwnerIndex
            Case NX_NODEINDEX.DIRECTOR
                If _Nx.Speaker = False Then
                    _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                Else
                    _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                    _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                End If
                _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, 0)

            Case Else
                Using lockmgr = New NxLockManager


                    ' When the hybrid already has calls, is below its session limit and is in
                    ' conference mode, LockCalls runs once per existing session before the new
                    ' line is pressed.
                    If device.PhonecallSessions.Count > 0 AndAlso device.HasMaxSessions = False AndAlso device.ConferenceMode Then
                        'lock all calls to this line

                        For Each currSession In device.PhonecallSessions.Values
                            Dim phoneCallLine = FindLine(currSession)
                            lockmgr.LockCalls(_Nx, phonecallSession, device.OwnerIndex - 1)

                        Next

                    End If

                    _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.TALENT, line.LineNumber - 1, device.OwnerIndex - 1)

                End Using

        End Select

    End Sub

    ''' <summary>
    ''' Does nothing when the zero-based line is unknown to the switch. The prefix and its threshold
    ''' come from the client's core data in buddy mode and from the settings file otherwise. A
    ''' non-numeric dialprefixcharlength makes CInt throw.
    ''' </summary>
    Protected Overrides Sub DialInternal(ByVal line As VirtualLine, ByVal device As VirtualDevice, ByVal number As String, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAddress As System.Net.IPEndPoint, ByVal codec As CodecDefinition)

        Dim nxLine As NxLine = Nothing

        If _Nx.Lines.TryGetValue(line.LineNumber - 1, nxLine) Then

            Dim minLength As Integer
            Dim prefix As String

            If Globals.IsBuddy Then
                prefix = Core.Data.CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "outbounddialprefix", String.Empty).Trim

                minLength = CInt(Core.Data.CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "dialprefixcharlength", "0"))
            Else
                prefix = IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "outbounddialprefix", String.Empty).Trim
                minLength = CInt(IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "dialprefixcharlength", "0"))
            End If

            ' The prefix applies only to numbers longer than the threshold. For example, with a
            ' threshold of 4, "123" (length 3) is dialled without a prefix, while "5551234" with
            ' prefix "9" is sent as "95551234". Only the trimmed length is tested; the number
            ' itself is dialled as given.
            If number.Trim.Length <= minLength Then
                prefix = String.Empty
            End If

            ' The CLI is stored before the line is pressed. When the resulting state event creates
            ' the session in ProcessLineState, it reads nxLine.CLI as the caller number.
            nxLine.CLI = number

            Using lockmgr = New NxLockManager
                ' LockCalls runs at column 0 only when the dialling device is the handset.
                If device.Handset Then
                    lockmgr.LockCalls(_Nx, line.PhonecallSession, 0)
                End If

                ' The pause, in milliseconds, separates the line press from the dial keys. It
                ' comes from postlinebuttonpause, or Globals.POST_LINE_BUTTON_PAUSE when that
                ' setting is absent.
                Dim pausetime = CType(IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "postlinebuttonpause", Globals.POST_LINE_BUTTON_PAUSE), Integer)

                Select Case device.OwnerIndex
                    Case NX_NODEINDEX.DIRECTOR
                        If _Nx.Speaker = False Then
                            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                        Else
                            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                        End If
                        _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, 0)

                        Thread.Sleep(pausetime)
                        ' Each character is sent as its character code; Asc("9") gives 57, for
                        ' example.
                        For Each ch As String In prefix & number
                            _Nx.ProducerControl.PostDialKey(NX_NODEINDEX.DIRECTOR, Asc(ch))
                        Next

                    Case Else
                        _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.TALENT, line.LineNumber - 1, device.OwnerIndex - 1)

                        Thread.Sleep(pausetime)
                        For Each ch As String In prefix & number

                            _Nx.ProducerControl.PostDialKey(NX_NODEINDEX.TALENT, Asc(ch))
                        Next

                End Select
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Lists every show except "Inactive". When exactly one remains, it is connected without
    ''' asking. Otherwise the stored default is used unless prompting is requested or the default is
    ''' missing or unknown, in which case the dialog is shown. Both DIRECTOR and TALENT are
    ''' connected to the same show and location. Cancelling sets _AttachSuccess False and releases
    ''' the waiting constructor.
    ''' </summary>
    Private Sub SelectNxShow()
        Using dlg As New DialogSelectList(My.Resources.XScreenSelectShow, True, "defaultshow", "promptshow")
            For Each show In _Nx.Shows
                If show.Key <> "Inactive" Then dlg.ListBox1.Items.Add(show.Key)
            Next
            dlg.ListBox1.SelectedIndex = 0
            dlg.ListBox1.Focus()

            dlg.Icon = Core.My.Resources.Resources.NxIcon

            dlg.ShowInTaskbar = True

            If dlg.ListBox1.Items.Count = 1 Then
                Dim show = dlg.ListBox1.SelectedItem
                Dim location = _Nx.Shows(show)
                _NxShow = show
                _Nx.ProducerControl.ConnectToShow(NX_NODEINDEX.DIRECTOR, show, "", location)
                _Nx.ProducerControl.ConnectToShow(NX_NODEINDEX.TALENT, show, "", location)

            Else
                Dim ret As DialogResult = DialogResult.OK

                Dim show As String = dlg.CheckForDefaultValue

                ' An empty show string here makes the OK branch fall back to the dialog's
                ' selection.
                If dlg.Prompt OrElse String.IsNullOrEmpty(show) OrElse _Nx.Shows.ContainsKey(show) = False Then
                    show = String.Empty
                    Globals.BringToFront(dlg.Handle)
                    ret = dlg.ShowDialog(_Owner)
                End If

                Select Case ret
                    Case DialogResult.OK
                        ' This covers both a skipped default and a dialog the user confirmed,
                        ' taking the highlighted list entry.
                        If String.IsNullOrEmpty(show) OrElse _Nx.Shows.ContainsKey(show) = False Then show = dlg.ListBox1.SelectedItem

                        Dim location = _Nx.Shows(show)
                        _NxShow = show
                        _Nx.ProducerControl.ConnectToShow(NX_NODEINDEX.DIRECTOR, show, "", location)
                        _Nx.ProducerControl.ConnectToShow(NX_NODEINDEX.TALENT, show, "", location)

                    Case Else
                        _AttachSuccess = False
                        _Attached.Set()
                End Select
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Offers each director plus a talent entry, using the stored default unless prompting is
    ''' requested or the default is not recognised. Choosing a director attaches to it, records its
    ''' name and mode, and raises OnHandsetDeviceAdded. Choosing talent, or having no directors,
    ''' attaches as talent with no handset. Cancelling signals a failed attachment.
    ''' </summary>
    Private Sub SelectNxDirector()

        ' attach to director
        If _Nx.Directors.Count > 0 Then
            Using dlg As New DialogSelectList(My.Resources.XScreenSelectDirector, True, "defaultdirector", "promptdirector")
                For Each d As KeyValuePair(Of String, Boolean) In _Nx.Directors
                    dlg.ListBox1.Items.Add(d.Key)
                Next
                dlg.ListBox1.Items.Add(Core.My.Resources.Resources.NXTalent)
                dlg.ListBox1.SelectedIndex = 0
                dlg.ListBox1.Focus()

                dlg.Icon = Core.My.Resources.Resources.NxIcon

                dlg.ShowInTaskbar = True


                SplashScreen.SetProgress(My.Resources.XScreenSelectDirector)

                Dim ret As DialogResult = DialogResult.OK

                Dim director As String = dlg.CheckForDefaultValue

                If dlg.Prompt OrElse String.IsNullOrEmpty(director) OrElse (director <> Core.My.Resources.Resources.NXTalent AndAlso director <> Core.My.Resources.Resources.NXTalent AndAlso _Nx.Directors.ContainsKey(director) = False) Then
                    director = String.Empty
                    Globals.BringToFront(dlg.Handle)
                    ret = dlg.ShowDialog(_Owner)
                End If

                Select Case ret
                    Case DialogResult.OK
                        ' If the stored default was discarded or unknown, the dialog's selection
                        ' is used.
                        If String.IsNullOrEmpty(director) OrElse (director <> Core.My.Resources.Resources.NXTalent AndAlso _Nx.Directors.ContainsKey(director) = False) Then director = dlg.ListBox1.SelectedItem
                        If director <> Core.My.Resources.Resources.NXTalent Then
                            _HasHandset = True
                            _Nx.ProducerControl.AttachToDirector(NX_NODEINDEX.DIRECTOR, director)
                            _DirectorName = director

                            ' A director whose entry is True gets FreeAccess; one whose entry is
                            ' False gets Locking.
                            If _Nx.Directors(_DirectorName) = True Then
                                _DirectorMode = CallProvider.HandsetOperationMode.FreeAccess
                            Else
                                _DirectorMode = CallProvider.HandsetOperationMode.Locking

                            End If

                            MyBase.OnHandsetDeviceAdded(_DirectorName, _DirectorMode)

                        Else
                            _HasHandset = False
                            _Nx.ProducerControl.AttachAsTalent(NX_NODEINDEX.DIRECTOR)
                        End If
                    Case Else
                        _AttachSuccess = False
                        _Attached.Set()
                End Select
            End Using
        Else
            _HasHandset = False
            _Nx.ProducerControl.AttachAsTalent(NX_NODEINDEX.DIRECTOR)
        End If
    End Sub

    ''' <summary>
    ''' Applies one switch line's column state to its VirtualLine. Idle, busy-all and invalid end
    ''' the call: the record is completed, the session is removed from its device and from the line,
    ''' and the CLI is cleared. Every other state first makes sure a session exists and then sets
    ''' the line state. It also updates the Screened flag and the screening button, and moves the
    ''' session to the device the state names. Finally AcceptCalls is refreshed from the service.
    ''' </summary>
    Private Sub ProcessLineState(ByVal nxLine As NxLine)
        Select Case nxLine.ColumnState

            Case NxLine.LineState.LINE_STATE_IDLE, NxLine.LineState.LINE_STATE_BUSY_ALL, NxLine.LineState.LINE_STATE_INVALID
                ' end call
                ' remove call and release xscreen line
                If nxLine.Equals(_siezedLine) Then
                    _siezedLine = Nothing
                End If

                If nxLine.Line.HasSession Then

                    Dim device As VirtualDevice = Me.FindDevice(nxLine.Line.PhonecallSession)

                    If device IsNot Nothing Then
                        ' The call record is completed and the device released only when a device
                        ' owns the session; the line's session is removed either way.
                        nxLine.Line.PhonecallSession.CompleteCallRecord()
                        device.RemoveSession(nxLine.Line.PhonecallSession.GUID)

                    End If

                    nxLine.Line.RemoveSession()

                End If

                nxLine.CLI = ""

            Case Else

                If nxLine.Line.HasSession = False Then
                    Dim ringing As Boolean

                    If nxLine.ColumnState = NxLine.LineState.LINE_STATE_RINGING Then
                        ringing = True
                    Else
                        ringing = False
                    End If

                    ' A new session rings only when the line is currently ringing; a call first
                    ' seen in any other state starts unrung. Its caller number is whatever CLI the
                    ' line holds at this moment.
                    Dim phoneCall As New PhonecallSessionNx(ringing, nxLine.CLI, DirectCast(_Providers(Globals.CallProviderName), NxService), nxLine.Line.LineNumber)

                    ' Keys collected for an earlier call are discarded so they do not carry over
                    ' into this one.
                    _keyPressQueue.Clear()

                    nxLine.Line.AddSession(phoneCall)

                End If

                ' The session becomes established on the first state other than ringing and stays
                ' established afterwards.
                If nxLine.Line.PhonecallSession.Established = False Then
                    If nxLine.ColumnState <> NxLine.LineState.LINE_STATE_RINGING Then nxLine.Line.PhonecallSession.OnSessionEstablished()
                End If

                ' -1 means no target device, so whichever device holds the session releases it
                ' below.
                Dim moveToDevice As Integer = -1

                Select Case nxLine.ColumnState

                    Case NxLine.LineState.LINE_STATE_ON_AIR
                        ' An on-air column maps to device ActiveColumn + 1. For example, column 2
                        ' gives device 3, the same device from which LockCall subtracts one to
                        ' address TALENT column 2.
                        moveToDevice = nxLine.ActiveColumn + 1

                        nxLine.Line.State = VirtualLine.LineState.Active

                    Case NxLine.LineState.LINE_STATE_ON_AIR_LOCKED
                        moveToDevice = nxLine.ActiveColumn + 1

                        nxLine.Line.State = VirtualLine.LineState.ActiveLocked

                    Case NxLine.LineState.LINE_STATE_HANDSET_LOCKED, NxLine.LineState.LINE_STATE_SPEAKER_LOCKED
                        ' Handset and speaker states move the session to device index 0.
                        moveToDevice = 0
                        nxLine.Line.State = VirtualLine.LineState.ActiveLocked

                    Case NxLine.LineState.LINE_STATE_HANDSET, NxLine.LineState.LINE_STATE_SPEAKER
                        moveToDevice = 0
                        nxLine.Line.State = VirtualLine.LineState.Active

                    Case NxLine.LineState.LINE_STATE_HOLD
                        nxLine.Line.State = VirtualLine.LineState.OnHold

                    Case NxLine.LineState.LINE_STATE_READY_HOLD, NxLine.LineState.LINE_STATE_READY_NEXT
                        nxLine.Line.State = VirtualLine.LineState.Ready

                    Case NxLine.LineState.LINE_STATE_USED_ELSEWHERE
                        moveToDevice = -1

                        ' In use elsewhere: the line stays active but no local device owns it.
                        nxLine.Line.ActiveDevice = Guid.Empty
                        nxLine.Line.State = VirtualLine.LineState.Active

                    Case NxLine.LineState.LINE_STATE_RINGING
                        ' do nothing

                    Case Else
                        Nx.Log.WriteLine("Unexpected line {0} state - {1}", nxLine.LineNumber, nxLine.ColumnState)

                End Select

                ' Both ready states mark the call screened. The change is raised with Guid.Empty,
                ' so Line_PhonecallPropertyChanged does not echo it back to the switch.
                If nxLine.ColumnState = NxLine.LineState.LINE_STATE_READY_NEXT Or nxLine.ColumnState = NxLine.LineState.LINE_STATE_READY_HOLD Then
                    If nxLine.Line.PhonecallSession.Phonecall.Screened = False Then
                        nxLine.Line.PhonecallSession.Phonecall.Screened = True
                        nxLine.Line.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(nxLine.Line.PhonecallSession.Phonecall.DbCallGuid, Guid.Empty, CallLogEventArgs.PropertyType.Screened, True))
                    End If

                ElseIf nxLine.Line.PhonecallSession.Phonecall.Screened And nxLine.ColumnState <> NxLine.LineState.LINE_STATE_HOLD And nxLine.ColumnState <> NxLine.LineState.LINE_STATE_ON_AIR Then
                    ' Any state other than ready, hold or on air clears the flag; a screened call
                    ' keeps it while on hold or on air.
                    nxLine.Line.PhonecallSession.Phonecall.Screened = False

                    nxLine.Line.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(nxLine.Line.PhonecallSession.Phonecall.DbCallGuid, Guid.Empty, CallLogEventArgs.PropertyType.Screened, False))

                End If

                'this doesn't directly relate to the line status, so can be done
                'regardless of the line status.
                SendScreenButtonAvailable(nxLine)

                ' now try to move line to another device if it has a specified device (not -1)
                If moveToDevice >= 0 Then

                    ' The session leaves its old device only when that device differs from the
                    ' target, and it joins the target only if a device with that index exists.
                    Dim oldDevice As VirtualDevice = Me.FindDevice(nxLine.Line.PhonecallSession)

                    If oldDevice IsNot Nothing AndAlso oldDevice.OwnerIndex <> moveToDevice Then
                        oldDevice.RemoveSession(nxLine.Line.PhonecallSession.GUID)
                    End If

                    If oldDevice Is Nothing OrElse oldDevice.OwnerIndex <> moveToDevice Then
                        Dim newDevice As VirtualDevice = Nothing

                        If _DevicesByIndex.TryGetValue(moveToDevice, newDevice) Then
                            newDevice.AddSession(nxLine.Line, True, Nothing)
                        End If

                    End If

                Else
                    ' With no target, the owning device releases the line's session, because an
                    ' OwnerIndex never equals -1 unless a device was created with that index.
                    Dim oldDevice As VirtualDevice = Me.FindDevice(nxLine.Line.PhonecallSession)

                    If oldDevice IsNot Nothing AndAlso oldDevice.OwnerIndex <> moveToDevice Then
                        oldDevice.RemoveSession(nxLine.Line)
                    End If

                End If

        End Select

        Dim nxSvc As Service = Nothing

        If _Providers.TryGetValue(Globals.CallProviderName, nxSvc) Then
            ' The service's AcceptCalls overrides the busy-all based value set in AddLine, and
            ' this runs for every state, including the ending ones.
            nxLine.Line.AcceptCalls = nxSvc.AcceptCalls
        End If

    End Sub

    ''' <summary>
    ''' Acts only in Locking mode. In the ready states screening is disallowed; in every other state
    ''' it is allowed only while the line is on the speaker. It is reached only after
    ''' ProcessLineState has ensured a session exists.
    ''' </summary>
    Private Sub SendScreenButtonAvailable(ByVal line As NxLine)

        If _DirectorMode = CallProvider.HandsetOperationMode.Locking Then
            If line.ColumnState = NxLine.LineState.LINE_STATE_READY_NEXT Or line.ColumnState = NxLine.LineState.LINE_STATE_READY_HOLD Then
                line.Line.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(line.Line.PhonecallSession.Phonecall.DbCallGuid, Guid.Empty, CallLogEventArgs.PropertyType.AllowScreening, False))
            Else
                line.Line.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(line.Line.PhonecallSession.Phonecall.DbCallGuid, Guid.Empty, CallLogEventArgs.PropertyType.AllowScreening, line.ColumnState = NxLine.LineState.LINE_STATE_SPEAKER))
            End If
        End If

    End Sub

    Public Overrides Sub ReinviteCall(ByVal send As Object, ByVal e As CallAudioEventArgs)

    End Sub

    ''' <summary>
    ''' Marks the attachment as successful and releases the constructor's wait.
    ''' </summary>
    Private Sub _Nx_Attached(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Nx.AttachedSession0
        _AttachSuccess = True
        _Attached.Set()
    End Sub

    Private Sub _Nx_DirectorListReceived(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Nx.DirectorListReceived
        ' Invoke runs the director dialog on the owner form's thread and blocks the event's thread
        ' until the dialog returns.
        Dim d As MethodInvoker = AddressOf SelectNxDirector
        _Owner.Invoke(d)
    End Sub

    Private Sub _Nx_LineAdded(ByVal line As NxLine) Handles _Nx.LineAdded
        ' The line is added but its state is not applied until its next LineState event.
        AddLine(line)
    End Sub

    Private Sub _Nx_LineState(ByVal line As NxLine) Handles _Nx.LineState
        ' State events for lines without a VirtualLine are ignored; such lines were either never
        ' added or were skipped by the licence limit.
        If line.Line IsNot Nothing Then ProcessLineState(line)
    End Sub

    Private Sub _Nx_ShowListReceived(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Nx.ShowListReceived
        ' The show dialog is marshalled the same way as the director dialog.
        Dim d As MethodInvoker = AddressOf SelectNxShow
        _Owner.Invoke(d)
    End Sub

    Private Sub _Nx_SiezeLine(ByVal line As NxLine) Handles _Nx.LineSieze
        Nx.Log.WriteVerbose("_Nx_SiezeLine: {0}", line)
        ' The reference is replaced atomically, since the key handler below reads it from the
        ' event side.
        Interlocked.Exchange(Of NxLine)(_siezedLine, line)
    End Sub

    ''' <summary>
    ''' Each key is appended to the queue. While a seized line exists, the whole accumulated string
    ''' becomes its phone number; for example, keys 5, 5, 1 show "551".
    ''' </summary>
    Private Sub _Nx_KeyPressReceived(ByVal key As Char) Handles _Nx.DialKey
        _keyPressQueue.Enqueue(key)

        If _siezedLine IsNot Nothing Then
            _siezedLine.Line.SetPhoneNumber(New String(_keyPressQueue.ToArray))
            MyBase.OnSwitchCallDetails(_siezedLine.Line)
        End If
    End Sub


    ''' <summary>
    ''' When the device GUID is not one of this provider's devices, only the number is stored on the
    ''' switch line as its CLI and nothing is dialled. Known devices go through the base class.
    ''' </summary>
    Protected Overrides Sub DialSync(ByVal deviceGUID As System.Guid, ByVal lineGUID As System.Guid, ByVal number As String, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint, ByVal dialResult As CallProvider.DialResultDelegate, ByVal codec As CodecDefinition)

        If _Devices.ContainsKey(deviceGUID) = False Then
            Dim line As VirtualLine = _Lines(lineGUID)
            Dim nxLine As NxLine = Nothing

            If _Nx.Lines.TryGetValue(line.LineNumber - 1, nxLine) Then
                nxLine.CLI = number

            End If
        Else
            MyBase.DialSync(deviceGUID, lineGUID, number, localAudioEndpoint, mappedAudioEndpoint, dialResult, codec)
        End If

    End Sub

    Public Overrides Sub RequestAudio(ByVal recordingGuid As Guid, ByVal callGuid As Guid)

    End Sub

    Private Sub _Nx_DelayDump(ByVal bOn As Boolean) Handles _Nx.DelayDump
        ' Relays the switch's delay-dump state as a button state change.
        MyBase.OnButtonStateChanged(New ButtonStateChangedEventArgs(NxDirectorButtonType.DelayDump, bOn))

    End Sub

    Private Sub _Nx_LineAnswered(ByVal line As NxLine) Handles _Nx.LineAnswered
        ' An answered line refreshes the call details shown for it.
        MyBase.OnSwitchCallDetails(line.Line)
    End Sub

    Private Sub _Nx_Recording(ByVal bOn As Boolean) Handles _Nx.Recording
        ' Relays the switch's recording state as a button state change.
        MyBase.OnButtonStateChanged(New ButtonStateChangedEventArgs(NxDirectorButtonType.Recording, bOn))

    End Sub

    Private Sub _Nx_LineSelect(ByVal line As NxLine) Handles _Nx.LineSelect
        ' A selected line refreshes the call details the same way as an answered line.
        MyBase.OnSwitchCallDetails(line.Line)
    End Sub

End Class
