''' <summary>
''' Event data holding one read-only maximum buddy count, fixed at construction.
''' </summary>
<Serializable()> _
Public Class BuddyInfoEventArgs
    Inherits EventArgs

    Public ReadOnly MaxAllowedBuddies As Integer

    Public Sub New(ByVal maxAllowedBuddies As Integer)
        Me.MaxAllowedBuddies = maxAllowedBuddies
    End Sub

End Class
