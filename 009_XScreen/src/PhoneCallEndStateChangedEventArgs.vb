' Defines the event-argument and exception types used for telephony state. A serializable record
' holds a call end's identity, its state and whether it went to voicemail, and another wraps raw
' received text. A line-state record carries line details and has two shared parsers that turn
' protocol state strings into enum values. These parsers log a warning on unrecognised text and
' fall back to a default. An exception type keeps both a failed request and its response.
Imports VelroTo.VX
Imports VelroTo.Common

<Serializable()> Public Class PhoneCallEndStateChangedEventArgs
  Inherits EventArgs

  ''' <summary>
  ''' Members take implicit values from 0 upward in declaration order, so callidle is 0 and
  ''' callredialling is 13. Reordering or inserting members changes the number stored for each
  ''' state, including in serialized instances.
  ''' </summary>
  Public Enum enumCallState
    callidle              '/* idle */
    callringing           '/* ringing */
    callconnected         '/* call connected */
    calldisconnecting     '/* call disconnecting */
    callsuspendreq        '/* call suspend request */
    callsuspended         '/* call suspended */
    callresumereq         '/* call resume request */
    calldialling          '/* call dialling */
    calldialled           '/* call dialled */
    calllocaldial         '/* call local dial only */
    callqueued            '/* call queued */
    callparked            '/* call parked */
    callheld              '/* call held */
    callredialling        '/* call re-dialling */
  End Enum

  ''' <summary>
  ''' All three fields are ReadOnly and set only in the constructor, so an instance cannot change
  ''' after it is raised.
  ''' </summary>
  Public ReadOnly EndGuid As Guid
  Public ReadOnly State As enumCallState
  Public ReadOnly SentToVoicemail As Boolean
  Public Sub New(ByVal endGuid As Guid, ByVal state As enumCallState, ByVal sentToVoicemail As Boolean)
    Me.EndGuid = endGuid
    Me.State = state
    Me.SentToVoicemail = sentToVoicemail
  End Sub
  ''' <summary>
  ''' Only EndGuid and State appear; SentToVoicemail is left out. The enum is formatted by name,
  ''' giving for example "PhoneCallEndStateChangedEventArgs End:&lt;guid&gt; - callringing".
  ''' </summary>
  Public Overrides Function ToString() As String
    Return String.Format("PhoneCallEndStateChangedEventArgs End:{0} - {1}", Me.EndGuid, Me.State)
  End Function

End Class

<Serializable()> Public Class VxDataReceivedEventArgs
  Inherits EventArgs
  Public ReadOnly Data As String
  Public Sub New(ByVal data As String)
    Me.Data = data
  End Sub
End Class

Public Class VxLineStateEventArgs
  Inherits EventArgs
  Public ReadOnly Line As Integer
  Public ReadOnly LineState As VxStudioLineStateChangedEventArgs.VxLineState
  Public ReadOnly CallState As VxStudioLineStateChangedEventArgs.VxCallState
  Public ReadOnly Hybrid As Integer
  Public ReadOnly Remote As String
  Public ReadOnly Direction As String
  Public ReadOnly Port As Integer
  Public ReadOnly Cause As Integer
  Public Sub New(ByVal line As Integer, ByVal lineState As VxStudioLineStateChangedEventArgs.VxLineState, ByVal callState As VxStudioLineStateChangedEventArgs.VxCallState, _
                 ByVal hybrid As Integer, ByVal remote As String, ByVal direction As String, ByVal port As Integer, ByVal cause As Integer)
    Me.Line = line
    Me.LineState = lineState
    Me.CallState = callState
    Me.Hybrid = hybrid
    Me.Remote = remote
    Me.Direction = direction
    Me.Port = port
    Me.Cause = cause
  End Sub

  ''' <summary>
  ''' Matches the whole string against fixed tokens with no trimming, so a padded value such as "
  ''' IDLE" is not recognised. Unknown text is logged and then mapped to Idle, so callers cannot
  ''' tell it apart from a real IDLE report.
  ''' </summary>
  Public Shared Function GetState(ByVal state As String) As VxStudioLineStateChangedEventArgs.VxLineState
    Select Case state
      Case "IDLE"
        Return VxStudioLineStateChangedEventArgs.VxLineState.Idle
      Case "RINGING_IN"
        Return VxStudioLineStateChangedEventArgs.VxLineState.RingingIn
      Case "SEIZED"
        Return VxStudioLineStateChangedEventArgs.VxLineState.Seized
      Case "ON_AIR"
        Return VxStudioLineStateChangedEventArgs.VxLineState.OnAir
      Case "ON_HANDSET"
        Return VxStudioLineStateChangedEventArgs.VxLineState.OnHandset
      Case "ON_HOLD"
        Return VxStudioLineStateChangedEventArgs.VxLineState.OnHold
      Case "ON_HOLD_READY"
        Return VxStudioLineStateChangedEventArgs.VxLineState.OnHoldReady
      Case "ON_AIR_LOCKED"
        Return VxStudioLineStateChangedEventArgs.VxLineState.OnAirLocked
      Case "BUSY"
        Return VxStudioLineStateChangedEventArgs.VxLineState.Busy
      Case "SEIZED_EW"
        Return VxStudioLineStateChangedEventArgs.VxLineState.SeizedEw
      Case "ON_HANDSET_EW"
        Return VxStudioLineStateChangedEventArgs.VxLineState.OnHandsetEw
      Case "USED_EW"
        Return VxStudioLineStateChangedEventArgs.VxLineState.UsedEw
      Case "NONE"
        Return VxStudioLineStateChangedEventArgs.VxLineState.None
      Case Else
        ' Case Else only logs. Control then leaves the Select and reaches the Idle return below.
        Log.General.WriteWarning("Unknown line state - {0}", state)
    End Select
    Return VxStudioLineStateChangedEventArgs.VxLineState.Idle
  End Function

  ''' <summary>
  ''' Trims before matching, so " ESTABLISHED " gives Established. NONE and IDLE both map to None.
  ''' Unknown text is logged in its original untrimmed form and returns None. A Nothing argument
  ''' throws at Trim.
  ''' </summary>
  Public Shared Function GetCallState(ByVal state As String) As VxStudioLineStateChangedEventArgs.VxCallState
    Select Case state.Trim()
      Case "NONE", "IDLE"
        Return VxStudioLineStateChangedEventArgs.VxCallState.None
      Case "DIALING"
        Return VxStudioLineStateChangedEventArgs.VxCallState.Dialing
      Case "RINGING_OUT"
        Return VxStudioLineStateChangedEventArgs.VxCallState.RingingOut
      Case "RINGING_IN"
        Return VxStudioLineStateChangedEventArgs.VxCallState.RingingIn
      Case "ACCEPTING"
        Return VxStudioLineStateChangedEventArgs.VxCallState.Accepting
      Case "ESTABLISHED"
        Return VxStudioLineStateChangedEventArgs.VxCallState.Established
      Case "TERMINATED"
        Return VxStudioLineStateChangedEventArgs.VxCallState.Terminated
      Case Else
        Log.General.WriteWarning("Unknown call state - {0}", state)
    End Select
    Return VxStudioLineStateChangedEventArgs.VxCallState.None
  End Function
End Class

<Serializable()> Public Class VxResponseException
  Inherits Exception

#Region "Declarations"

  Public ReadOnly Request As String
  Public ReadOnly Response As String

#End Region

#Region "Constructor"

  ''' <summary>
  ''' The base message is built from both strings. For example, request "X" and response "ERR" give
  ''' "Request 'X' failed - response 'ERR'". The raw values stay available in Request and Response.
  ''' </summary>
  Public Sub New(ByVal request As String, ByVal response As String)
    MyBase.New(String.Format("Request '{0}' failed - response '{1}'", request, response))
    Me.Request = request
    Me.Response = response
  End Sub


#End Region

End Class
