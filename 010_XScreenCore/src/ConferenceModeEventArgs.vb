''' <summary>
''' Serializable event data for turning conferencing on or off; Forward stays writable after
''' construction, while ConferencingOn is fixed.
''' </summary>
<System.Serializable()> _
Public Class ConferenceModeEventArgs
    Inherits EventArgs

    Public Forward As Boolean
    Public ReadOnly ConferencingOn As Boolean

    Public Sub New(ByVal forward As Boolean, ByVal conferencingOn As Boolean)
        MyBase.New()
        Me.Forward = forward
        Me.ConferencingOn = conferencingOn
    End Sub

End Class
