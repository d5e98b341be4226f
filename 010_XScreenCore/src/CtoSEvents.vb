Imports System
<System.Serializable()> _
Public Class CtoSEvents
    Inherits CtoSBaseCommand

    Public ReadOnly Type As MethodType

    <System.Serializable()> _
    Public Enum MethodType
        RequestLinesAndDevices
        KeepAlive
        KeepAliveResponse
        Drop
        Chat
        CallLogEntryChanged
        DirectoryEntryChanged
        MakeDemoCall
        Disconnect
        AcceptCalls
        AddDevice
        Lock
        RequestCallProviderDirectory
        CallProviderDirectoryChange
    End Enum

    ''' <summary>
    ''' These events have no target object, so the base id is always Guid.Empty.
    ''' </summary>
    Public Sub New(ByVal type As MethodType, ByVal e As EventArgs)
        MyBase.New(Guid.Empty, e)
        Me.Type = type
    End Sub

    ''' <summary>
    ''' Unlike the device and line commands, the id is left out because it is always empty.
    ''' </summary>
    Public Overrides Function toString() As String
        Return String.Format("CtoSEvents - {0} - {1}", Me.Type, e)
    End Function

End Class
