Imports System
<System.Serializable()> _
Public Class CtoSDeviceCommand
    Inherits CtoSBaseCommand

    Public ReadOnly Type As MethodType

    <System.Serializable()> _
    Public Enum MethodType
        Dial
        Unhold
        Answer
        TransferFromLine
        ServerDeviceTransferFromLine
        ServerDeviceReinviteCall
        ServerDeviceDial
        ServerDeviceUnhold
        ServerDeviceAnswer
        ServerDeviceAnswerNext
        FaderStateChanged
        DownloadAudio
        RequestCallLogAudio
        ConferenceModeChanged
        SendDTMF
    End Enum


    ''' <summary>
    ''' Pairs a target object id and an action with that action's event data, kept in the base
    ''' class.
    ''' </summary>
    Public Sub New(ByVal objectGuid As Guid, ByVal type As MethodType, ByVal e As EventArgs)
        MyBase.New(objectGuid, e)
        Me.Type = type
    End Sub

    ''' <summary>
    ''' e is formatted by its own ToString, which for a type that does not override it gives only
    ''' the type name.
    ''' </summary>
    Public Overrides Function toString() As String
        Return String.Format("CtoSDeviceCommand - {0} - {1} - {2}", Me.ObjectGuid, Me.Type, e)
    End Function

End Class
