Imports System
<System.Serializable()> _
Public Class GuidCommandEventArgs
    Inherits EventArgs

    Public ReadOnly Guid As Guid

    ''' <summary>
    ''' Wraps one read-only Guid; Guid.Empty is stored as given.
    ''' </summary>
    Public Sub New(ByVal guid As Guid)
        MyBase.New()
        Me.Guid = guid
    End Sub

End Class
