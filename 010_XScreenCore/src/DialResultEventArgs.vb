Imports System
<System.Serializable()> _
Public Class DialResultEventArgs
    Inherits EventArgs

    Public ReadOnly DeviceGuid As Guid
    Public ReadOnly Number As String
    Public ReadOnly Success As Boolean
    Public ReadOnly Response As String
    Public ReadOnly LocalAudioPort As Integer

    ''' <summary>
    ''' All five values are read-only and set only here; nothing ties Success to Response or
    ''' LocalAudioPort, so a receiver reads each one as given.
    ''' </summary>
    Public Sub New(ByVal deviceGuid As Guid, ByVal number As String, ByVal success As Boolean, ByVal response As String, ByVal localAudioPort As Integer)
        MyBase.New()
        Me.DeviceGuid = deviceGuid
        Me.Number = number
        Me.Success = success
        Me.Response = response
        Me.LocalAudioPort = localAudioPort
    End Sub

End Class
