Imports GarriTor.SDP

''' <summary>A call set up by an INVITE we sent, with its dialogs (RFC 3261 §12-13).</summary>
Public Class SIPSession
    Private _remoteSDPBody As String

    Public Event SessionCancelled As EventHandler
    Public Event SessionEnded As EventHandler

    Public Sub New(invite As SIPInviteRequest)
        OriginalInvite = invite
        Dialogs.Add(New SIPDialog(invite))
    End Sub

    Public ReadOnly Property OriginalInvite As SIPInviteRequest
    Public ReadOnly Property Dialogs As New List(Of SIPDialog)

    ''' <summary>The remote session description. A body in which GarriTor.SDP finds no audio media is logged and not taken.</summary>
    Public Property RemoteSDPBody As String
        Get
            Return _remoteSDPBody
        End Get
        Set(body As String)
            Using description As New SDPMessage()
                If Not String.IsNullOrEmpty(body) AndAlso description.Parse(body) AndAlso description.FindMedia("audio") IsNot Nothing Then
                    _remoteSDPBody = body
                Else
                    SIPClient.Log.WriteWarning("SIPSession {0} - SDP body without audio media ignored", OriginalInvite.CallIdHeader.Value)
                End If
            End Using
        End Set
    End Property

    ''' <summary>The INVITE failed or was cancelled.</summary>
    Public Sub OnSessionCancelled(reason As String)
        SIPClient.Log.WriteLine("SIPSession {0} cancelled - {1}", OriginalInvite.CallIdHeader.Value, reason)
        RaiseEvent SessionCancelled(Me, EventArgs.Empty)
    End Sub

    ''' <summary>An answer (or early media) arrived; a body in it becomes the remote SDP.</summary>
    Public Sub OnSessionEstablished(body As String)
        If Not String.IsNullOrEmpty(body) Then RemoteSDPBody = body
        SIPClient.Log.WriteLine("SIPSession {0} {1}", OriginalInvite.CallIdHeader.Value, Dialogs(0).State)
    End Sub
End Class

''' <summary>The dialog of a session, seen from our (calling) side.</summary>
Public Class SIPDialog
    Public Enum DialogState
        early
        established
    End Enum

    Private _localSequence As Integer

    Friend Sub New(invite As SIPRequest)
        CallId = invite.CallIdHeader.Value
        LocalRecipient = New SIPAddressHeader("From", invite.FromHeader.Value)
        RemoteRecipient = New SIPAddressHeader("To", invite.ToHeader.Value)
        TargetUri = invite.RequestUri
        Request = invite
        _localSequence = invite.CSeqHeader.Sequence
    End Sub

    Public ReadOnly Property CallId As String
    ''' <summary>Our From header, with our tag.</summary>
    Public ReadOnly Property LocalRecipient As SIPAddressHeader
    ''' <summary>The remote To header; its tag is the remote tag.</summary>
    Public ReadOnly Property RemoteRecipient As SIPAddressHeader
    Public Property State As DialogState
    ''' <summary>Where requests in the dialog go: the remote Contact once known.</summary>
    Public Property TargetUri As String
    ''' <summary>The route set, in the order the Route headers are sent.</summary>
    Public Property Routes As New List(Of SIPHeader)
    ''' <summary>The INVITE that created the dialog.</summary>
    Public ReadOnly Property Request As SIPRequest

    ''' <summary>The next CSeq number of a request we send in the dialog.</summary>
    Friend Function NextLocalSequence() As Integer
        Return Interlocked.Increment(_localSequence)
    End Function
End Class
