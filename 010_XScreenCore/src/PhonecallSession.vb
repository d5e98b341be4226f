' Abstract base for a live call session that satisfies ISession and links call signalling to the
' call's PhonecallRecord. Construction gives the session a fresh Guid, stores the line and call
' flags, and normalises the caller number through SetCLI. The On methods drive the lifecycle:
' establishment sets Established, while cancel and end first write the call's duration through
' CompleteCallRecord and then raise their events. Property changes signalled by the record
' attached with SetPhonecall are saved, alert levels by number and everything else by call Guid,
' then re-raised as PhonecallPropertyChanged. Derived classes supply jitter through
' ProviderJitter.
Imports PhoneBOX.Audio
Imports VelroTo.SIP
Imports VelroTo.Common

<Serializable()> _
Partial Public MustInherit Class PhonecallSession
    Implements ISession

#Region " Events "

    '[PhoneCallSessionCreated] [Session establishing / SDP sent]
    '[SessionEstablished] [ACK sent]
    '[SessionCancelled] [INVITE sent]
    '[SessionEnded] [BYE sent]
    '[SessionLocalSDPBodyChanged]
    '[SessionRemoteSDPBodyChanged]
    '[SessionUnheld]
    '[SessionReinvite]
    '[listener.LocalAudioEndpointChange]

    <NonSerialized()> Public Event SessionEstablished As EventHandler
    <NonSerialized()> Public Event SessionReinvite As EventHandler(Of OfferingEventArgs)

    <NonSerialized()> Public Event SessionCancelled As EventHandler Implements PhoneBOX.Audio.ISession.SessionCancelled
    <NonSerialized()> Public Event SessionEnded As EventHandler Implements PhoneBOX.Audio.ISession.SessionEnded
    <NonSerialized()> Public Event SessionUnheld As EventHandler Implements PhoneBOX.Audio.ISession.SessionUnheld

    <NonSerialized()> Public Event SessionLocalSDPBodyChanged As EventHandler(Of SDPBodyEventArgs)
    <NonSerialized()> Public Event SessionRemoteSDPBodyChanged As EventHandler(Of SDPBodyEventArgs)

    <NonSerialized()> Public Event LocalAudioEndpointChanged As EventHandler(Of EndPointChangedEventArgs)

    <NonSerialized()> Public Event PhonecallPropertyChanged As EventHandler(Of CallLogEventArgs)

#End Region

#Region " Variables "
    ''' <summary>
    ''' Generated per instance and unrelated to the record's DbCallGuid; PhonecallSessionGuid
    ''' returns this, PhonecallRecordGuid the record's Guid.
    ''' </summary>
    Private _GUID As Guid

    ''' <summary>
    ''' WithEvents wires _PhonecallRecord_PropertyChanged to whichever record is assigned;
    ''' NonSerialized leaves the record out of serialized sessions.
    ''' </summary>
    <NonSerialized()> Private WithEvents _PhonecallRecord As PhonecallRecord
    Private _Established, _Received As Boolean
    Private _RemoteSDPBody As String
    Private _LocalSDPBody As String
    Private _localAudioEndpoint As Net.IPEndPoint 'endpoint local to this box
    ''' <summary>
    ''' CompleteCallRecord subtracts this from Now to get the call's duration.
    ''' </summary>
    Private _CreatedTime As Date 'The time at which the phonecall record was created
    Private _LineGroup As String
    Private _LineNumber As Integer

    ''' <summary>
    ''' SetCLI always leaves this non-empty, using "Withheld" or "Unavailable" when no digits
    ''' remain, so GetCLI returns an empty string only if SetCLI never ran.
    ''' </summary>
    Private _originalNumber As String = String.Empty
#End Region

#Region " Methods "
    Public Sub New(ByVal createdTime As Date, ByVal received As Boolean, ByVal established As Boolean, ByVal number As String, ByVal lineGroup As String, ByVal lineNumber As Integer)
        Me._GUID = Guid.NewGuid()
        _Received = received
        _CreatedTime = createdTime
        _LineGroup = lineGroup
        _Established = established
        _LineNumber = lineNumber

        SetCLI(number)
    End Sub

    Public Function GetCLI() As String
        Return _originalNumber
    End Function

    ''' <summary>
    ''' For example, "sip:0123456789@host" becomes "0123456789". A pipe-separated
    ''' CLIWithheldExceptions entry marks the call withheld if found anywhere in the number, and
    ''' every occurrence of it is removed. An empty entry, such as from a trailing "|", is
    ''' ignored.
    ''' </summary>
    Public Sub SetCLI(ByVal cli As String)
        If String.IsNullOrEmpty(cli) Then
            ' Nothing becomes an empty string so StripSIP and the later string calls do not fail.
            cli = ""
        End If
        Dim withheldExceptions As String
        Dim withheld As Boolean = False
        cli = StripSIP(cli)

        ' Read from the ini file on every call; with no setting, the default empty string skips
        ' the loop.
        withheldExceptions = VelroTo.Common.Settings.IniFile.GetIniSetting(SettingsInifile, "regional", "CLIWithheldExceptions", "")

        If Not String.IsNullOrEmpty(withheldExceptions) Then
            For Each withheldPrefix As String In withheldExceptions.Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
                ' The flag only matters when nothing is left: with an entry "X", "X" becomes ""
                ' and is reported "Withheld", while "X123" becomes "123" and is kept as a number.
                If cli.IndexOf(withheldPrefix) > -1 Then
                    withheld = True
                End If
                cli = cli.Replace(withheldPrefix, "")
            Next
        End If

        ' Runs before the placeholder substitution, so the lookup receives the cleaned, possibly
        ' empty, number expanded by GetFullNumber, never "Withheld" or "Unavailable".
        LookupPreviousCallData(Data.Locations.GetFullNumber(cli))

        If String.IsNullOrEmpty(cli) And withheld Then
            cli = "Withheld"
        ElseIf String.IsNullOrEmpty(cli) Then
            cli = "Unavailable"
        End If
        _originalNumber = cli
    End Sub

    Private Function StripSIP(ByVal cli As String) As String
        ' Every "sip:" is removed and everything from the first "@" on is dropped; a string
        ' without "@" keeps its full length.
        cli = cli.Replace("sip:", "")
        If cli.IndexOf("@") > -1 Then
            cli = cli.Substring(0, cli.IndexOf("@"))
        End If
        Return cli
    End Function

    ''' <summary>
    ''' Returns the number unchanged outside the XScreen flavour; inside it, the prefix and minimum
    ''' length come from the client data connection when IsBuddy is set and from the local ini file
    ''' otherwise.
    ''' </summary>
    Private Function StripDialPrefixFromNumber(ByVal number As String) As String
        ' Strips outbound dial prefix for XScreen Flavour
        If ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
            Dim dialPrefix As String
            Dim dialPrefixLength As Integer

            If IsBuddy Then
                dialPrefix = Data.CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "outbounddialprefix", String.Empty).Trim
                ' CType throws if the setting is not a whole number, so an unreadable
                ' dialprefixcharlength ends the call with an exception.
                dialPrefixLength = CType(Data.CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "dialprefixcharlength", "0"), Integer)
            Else
                dialPrefix = Settings.IniFile.GetIniSetting(SettingsInifile, "xscreen", "outbounddialprefix", String.Empty).Trim
                dialPrefixLength = CType(Settings.IniFile.GetIniSetting(SettingsInifile, "xscreen", "dialprefixcharlength", "0"), Integer)
            End If

            ' Measured on the trimmed number, whereas the prefix test below uses the untrimmed
            ' one; with length 4, "9123" is returned unchanged.
            If number.Trim.Length <= dialPrefixLength Then
                dialPrefix = String.Empty
            End If

            ' Only the leading occurrence of the prefix is counted and removed. With prefix
            ' "9" and length 4, "90123456" becomes "0123456". "91234"
            ' is kept, because "1234" is not longer than 4.
            If Not String.IsNullOrEmpty(dialPrefix) AndAlso number.StartsWith(dialPrefix) AndAlso number.Length - dialPrefix.Length > dialPrefixLength Then
                Return number.Substring(dialPrefix.Length, number.Length - dialPrefix.Length)
            End If
        End If

        Return number
    End Function
#End Region

    ''' <summary>
    ''' Serialization constructor with an empty body: a session built this way gets an empty Guid,
    ''' no record and default flags, with only _originalNumber set to an empty string by its
    ''' initializer.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

    End Sub

    ''' <summary>
    ''' Passes the number straight to the lookup, without SetCLI's cleaning or GetFullNumber, and
    ''' leaves GetCLI's value unchanged.
    ''' </summary>
    Public Sub UpdatePhoneNumber(ByVal number As String)
        LookupPreviousCallData(number)
    End Sub

#Region " Properties "
    Public ReadOnly Property PhonecallSessionGuid() As System.Guid Implements PhoneBOX.Audio.ISession.PhonecallSessionGuid
        Get
            Return Me._GUID
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The body is stored before the event, so handlers reading RemoteAudioDetails see the new
    ''' text.
    ''' </summary>
    Public Sub OnRemoteSDPBodyChanged(ByVal body As String)
        _RemoteSDPBody = body
        RaiseEvent SessionRemoteSDPBodyChanged(Me, New SDPBodyEventArgs(body))
    End Sub

    Public Sub OnLocalSDPBodyChanged(ByVal body As String)
        _LocalSDPBody = body
        RaiseEvent SessionLocalSDPBodyChanged(Me, New SDPBodyEventArgs(body))
    End Sub

    Public Delegate Sub SessionDelegate(ByVal session As PhonecallSession)

    Public Sub CompleteCallRecord()
        Try
            ' Duration is Now minus the creation time; any failure, including no record being
            ' attached, is logged with its message and swallowed so the calling end or cancel
            ' event is still raised.
            Data.Call.CompleteCallRecord(Phonecall.DbCallGuid, Now - _CreatedTime)
        Catch ex As Exception
            Log.General.WriteError("CompleteCallRecord - {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Established is set before the event; a handler exception is logged in full and swallowed,
    ''' leaving the flag set.
    ''' </summary>
    Public Sub OnSessionEstablished()
        Try
            _Established = True
            RaiseEvent SessionEstablished(Me, EventArgs.Empty)

        Catch ex As Exception
            Log.General.WriteError("session_SessionEstablished - {0}", ex.ToString())
        End Try
    End Sub

    Protected Sub OnSessionCancelled()
        'If we have not received a valid ACK, then we are sending a CANCEL request to abort the session - best place to store call data.
        CompleteCallRecord()
        ' Raised after the call record is completed, so handlers run once the duration has been
        ' written or the failure logged.
        RaiseEvent SessionCancelled(Me, EventArgs.Empty)
    End Sub

    Protected Sub OnSessionEnded()
        'The BYE message was received. (A call state change from connected to disconnected is the most reliable way of detecting this).
        CompleteCallRecord()
        RaiseEvent SessionEnded(Me, EventArgs.Empty)
    End Sub

    Protected Sub OnSessionReinvite(ByVal e As OfferingEventArgs)
        RaiseEvent SessionReinvite(Me, e)
    End Sub

    Private Sub _PhonecallRecord_PropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs) Handles _PhonecallRecord.PropertyChanged
        ' Alert level is stored against the caller's number, every other property against this
        ' call's DbCallGuid; the event is forwarded afterwards either way, unless the update
        ' throws.
        Select Case e.PropertyName
            Case CallLogEventArgs.PropertyType.AlertLevel
                Data.Alert.UpdateAlertLevel(_PhonecallRecord.Number, CType(e.PropertyValue, PhonecallRecord.AlertType))
            Case Else
                Data.Call.UpdateCallProperty(_PhonecallRecord.DbCallGuid, e.PropertyName, e.PropertyValue)
        End Select

        OnPhoneCallPropertyChanged(e)
    End Sub

    Private Sub OnPhoneCallPropertyChanged(ByVal e As CallLogEventArgs)
        RaiseEvent PhonecallPropertyChanged(Me, e)
    End Sub

    Public ReadOnly Property Phonecall() As PhonecallRecord
        Get
            Return _PhonecallRecord
        End Get
    End Property

    Public Sub SetPhonecall(ByVal pc As PhonecallRecord)
        ' Assigning the WithEvents field detaches the handler from the previous record and
        ' attaches it to the new one.
        _PhonecallRecord = pc
    End Sub

    Public ReadOnly Property PhonecallRecordGuid() As System.Guid Implements PhoneBOX.Audio.ISession.PhonecallRecordGuid
        Get
            ' Reads the attached record, so it fails if SetPhonecall has not run.
            Return Phonecall.DbCallGuid
        End Get
    End Property


    Public Sub OnUnHeld()
        RaiseEvent SessionUnheld(Me, EventArgs.Empty)
    End Sub

    Public ReadOnly Property LineNumber() As Integer
        Get
            Return _LineNumber
        End Get
    End Property

    Public ReadOnly Property Established() As Boolean
        Get
            Return _Established
        End Get
    End Property

    Public ReadOnly Property RemoteAudioDetails() As String
        Get
            Return _RemoteSDPBody
        End Get
    End Property
    Public ReadOnly Property LocalAudioDetails() As String
        Get
            Return _LocalSDPBody
        End Get
    End Property

    Public Property LocalAudioEndpoint() As System.Net.IPEndPoint Implements PhoneBOX.Audio.ISession.LocalAudioEndpoint
        Get
            Return _localAudioEndpoint
        End Get
        Set(ByVal value As System.Net.IPEndPoint)
            ' Built before assignment so the args carry both the old and new endpoint; the event
            ' is raised even when the value is unchanged.
            Dim e As EndPointChangedEventArgs = New EndPointChangedEventArgs(_localAudioEndpoint, value)
            _localAudioEndpoint = value
            Log.General.WriteLine("{0} - Local audio end point changed - {1}", Me.ToString, _localAudioEndpoint)
            RaiseEvent LocalAudioEndpointChanged(Me, e)
        End Set
    End Property
    Public ReadOnly Property Jitter() As System.TimeSpan Implements PhoneBOX.Audio.ISession.Jitter
        Get
            Return ProviderJitter
        End Get
    End Property

    Public ReadOnly Property Received() As Boolean Implements PhoneBOX.Audio.ISession.Received
        Get
            Return _Received
        End Get
    End Property

    Protected MustOverride ReadOnly Property ProviderJitter() As TimeSpan

End Class
