''' <summary>
''' Pop-up form with one button per alert level, where each button's Tag holds the numeric AlertType
''' value. Clicking a button stores that level in Selection, hides the form and raises
''' SelectionMade. If the form loses focus it only hides and raises no event.
''' </summary>
Friend Class FormCallAlertLevel
    Inherits System.Windows.Forms.Form
    Friend Event SelectionMade As EventHandler
    Private _Selection As PhonecallRecord.AlertType
    Public Sub New()
        InitializeComponent()
        ' Every control in the panel must be a Button, because the loop variable is typed Button.
        For Each B As Button In Me.TableLayoutPanel1.Controls
            AddHandler B.Click, AddressOf AlertLevel_Selected
        Next
    End Sub
    Private Sub FormCallAlertLevel_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.Hide()
    End Sub
    Public Property Selection() As PhonecallRecord.AlertType
        Get
            Return _Selection
        End Get
        Set(ByVal Value As PhonecallRecord.AlertType)
            _Selection = Value
            ' Setting the value also selects the first button whose Tag matches it. If no Tag
            ' matches, no button is selected.
            For Each IconControl As Control In Me.TableLayoutPanel1.Controls
                If TypeOf IconControl Is Button Then
                    Dim IconButton As Button = IconControl
                    If CInt(IconButton.Tag) = _Selection Then
                        IconButton.Select()
                        Return
                    End If
                End If
            Next
        End Set
    End Property
    Private Sub AlertLevel_Selected(ByVal sender As Object, ByVal e As EventArgs)
        Dim SelectedButoon As Button = CType(sender, System.Windows.Forms.Button)
        ' The Tag goes to Integer and then to AlertType, so a Tag of "2" gives the level whose
        ' value is 2.
        Me.Selection = CType(CInt(SelectedButoon.Tag), PhonecallRecord.AlertType)
        Me.Hide()
        RaiseEvent SelectionMade(Me, EventArgs.Empty)
    End Sub
    Public Sub ShowAlertLevelSelection()
        Me.Show()
        If Not Me.Focused Then
            Me.Focus()
        End If
    End Sub
End Class
