''' <summary>
''' Pop-up form for typing an age and confirming it with Enter. On Enter it stores the result as a
''' byte in Selection, hides itself and raises SelectionMade so the caller can read Selection. If
''' the form loses focus it only hides and raises no event.
''' </summary>
Friend Class FormCallAge
    Inherits System.Windows.Forms.Form
    Friend Event SelectionMade As EventHandler
    Private _Selection As Byte
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Private Sub FormCallAge_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.Hide()
    End Sub
    Public Property Selection() As Byte
        Get
            Return _Selection
        End Get
        Set(ByVal Value As Byte)
            _Selection = Value
        End Set
    End Property
    Public Sub ShowAgeSelection()
        Me.Show()
        If Not Me.Focused Then
            Me.Focus()
        End If
    End Sub
    Private Sub TextBoxAge_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxAge.KeyPress
        ' Only the Enter key acts. Empty or blank text counts as "no age" and is stored as 0.
        If CStr(e.KeyChar) = vbCr Then
            If TextBoxAge.Text.Trim = String.Empty Then
                Me.Selection = 0
                Me.Hide()
                RaiseEvent SelectionMade(Me, EventArgs.Empty)
            Else
                If IsNumeric(TextBoxAge.Text) Then
                    ' Out-of-range numbers are clamped: 200 becomes 255 and -5 becomes 0.
                    ' Non-numeric text also becomes 0.
                    If Val(TextBoxAge.Text) > 150 Then
                        Me.Selection = 255
                    ElseIf Val(TextBoxAge.Text) < 0 Then
                        Me.Selection = 0
                    Else
                        Me.Selection = CByte(TextBoxAge.Text)
                    End If
                Else
                    Me.Selection = 0
                End If
                ' Rewrites the box with the normalized value, so 0 shows as empty and 200 shows as
                ' 255.
                TextBoxAge.Text = IIf(Me.Selection = 0, "", Me.Selection.ToString).ToString
                Me.Hide()
                RaiseEvent SelectionMade(Me, EventArgs.Empty)
            End If
        End If
    End Sub
End Class
