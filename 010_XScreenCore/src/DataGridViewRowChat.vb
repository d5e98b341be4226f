' Builds a three-cell grid row holding a chat message's time, sender and text, all drawn in one
' colour.
Imports System.Drawing
Imports System.Windows.Forms

Public Class DataGridViewRowChat
    Inherits DataGridViewRow
    Dim _Time As New DataGridViewTextBoxCell
    Dim _From As New DataGridViewTextBoxCell
    Dim _Message As New DataGridViewTextBoxCell
    Public Sub New(ByVal time As DateTime, ByVal messageFrom As String, ByVal text As String, ByVal colour As Color)
        MyBase.New()
        ' Cells are added in time, sender, message order, matching the grid's first three columns
        ' by index.
        Me.Cells.Add(_Time)
        Me.Cells.Add(_From)
        Me.Cells.Add(_Message)

        ' Only the time of day is shown, formatted by the current culture.
        _Time.Value = time.ToLongTimeString
        _From.Value = messageFrom
        _Message.Value = text
        _Message.Style.WrapMode = DataGridViewTriState.True

        _Time.Style.ForeColor = colour
        _From.Style.ForeColor = colour
        _Message.Style.ForeColor = colour
    End Sub
End Class
