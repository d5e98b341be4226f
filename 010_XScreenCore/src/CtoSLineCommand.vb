Imports System
<System.Serializable()> _
Public Class CtoSLineCommand
    Inherits CtoSBaseCommand

    Public ReadOnly Type As MethodType


    <System.Serializable()> _
    Public Enum MethodType
        PhoneCallPropertyChanged
        Hold
        Reinvite
        SetDialCli
    End Enum


    ''' <summary>
    ''' Like the device command, it carries a target object id, one of these actions and its event
    ''' data.
    ''' </summary>
    Public Sub New(ByVal objectGuid As Guid, ByVal type As MethodType, ByVal e As EventArgs)
        MyBase.New(objectGuid, e)
        Me.Type = type

    End Sub

    Public Overrides Function tostring() As String
        Return String.Format("CtoSLineCommand - {0} - {1} - {2}", Me.ObjectGuid, Me.Type, Me.e)
    End Function
End Class
