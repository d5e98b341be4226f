Imports System
<System.Serializable()> _
Public Class FaderStateChangedEventArgs
    Inherits EventArgs

    Public ReadOnly Closed As Boolean

    ''' <summary>
    ''' A single read-only flag, fixed at construction; Serializable so it can travel inside a
    ''' command.
    ''' </summary>
    Public Sub New(ByVal closed As Boolean)
        MyBase.New()
        Me.Closed = closed
    End Sub

End Class
