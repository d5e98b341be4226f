Imports System
<System.Serializable()> _
Public Class CtoSBaseCommand

    ''' <summary>
    ''' Target object id; CtoSEvents always passes Guid.Empty, while the device and line commands
    ''' pass their own.
    ''' </summary>
    Public ReadOnly ObjectGuid As Guid
    Public ReadOnly e As EventArgs

    Public Sub New(ByVal objectGuid As Guid, ByVal e As EventArgs)
        MyBase.New()
        Me.ObjectGuid = objectGuid
        Me.e = e
    End Sub

End Class
