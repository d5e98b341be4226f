''' <summary>
''' Event argument carrying one read-only value of type t, fixed at construction.
''' </summary>
<Serializable()> _
Public Class GenericEventArgs(Of t)
    Inherits EventArgs

    Public ReadOnly AdjustmentValue As t

    Public Sub New(ByVal Target As t)
        AdjustmentValue = Target
    End Sub
End Class
