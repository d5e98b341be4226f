''' <summary>
''' The directory dock's list (rows are ListViewItemDirectory). Double buffered, so the owner-drawn
''' list does not flicker while it is refilled.
''' </summary>
Public Class ListViewDirectory
    Inherits ListView

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

End Class
