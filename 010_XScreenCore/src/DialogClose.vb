''' <summary>
''' Plain dialog form whose constructor only builds the designer-defined controls.
''' </summary>
Public Class DialogClose

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
