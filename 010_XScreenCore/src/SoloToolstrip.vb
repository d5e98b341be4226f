' Makes a toolstrip take focus as soon as a mouse click activates its window, so that first click
' reaches it.
Imports System.Windows.Forms

Public Class SoloToolstrip
    Inherits ToolStrip

    Private Const WM_MOUSEACTIVATE As Integer = &H21

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_MOUSEACTIVATE Then
            Me.Focus()
        End If

        MyBase.WndProc(m)
    End Sub
End Class
