''' <summary>
''' Shows a popup of buttons whose Tag holds the byte value of a PhonecallRecord.GenderType.
''' Clicking one stores it in Selection, hides the form and raises SelectionMade, while deactivation
''' hides the form without raising it.
''' </summary>
Friend Class FormCallGender
    Friend Event SelectionMade As EventHandler

    Public Sub New()
        InitializeComponent()

        ' Every control in the panel is wired to the same click handler.
        For Each Command As Button In TableLayoutPanel1.Controls
            AddHandler Command.Click, AddressOf Gender_Selected
        Next
    End Sub
    Private Sub FormCallGender_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.Hide()
    End Sub
    Private _Selection As PhonecallRecord.GenderType
    Public Property Selection() As PhonecallRecord.GenderType
        Get
            Return _Selection
        End Get
        Set(ByVal value As PhonecallRecord.GenderType)
            _Selection = value
            'mark the icon as selected
            For Each Ctrl As Control In TableLayoutPanel1.Controls
                If TypeOf Ctrl Is Button Then
                    Dim Btn As Button = DirectCast(Ctrl, Button)
                    ' Tags and the enum are compared as bytes; the first matching button gets
                    ' focus, and none does if no Tag matches.
                    If CByte(Btn.Tag) = CByte(_Selection) Then
                        Btn.Select()
                        Exit For
                    End If
                End If
            Next
        End Set
    End Property

    Private Sub Gender_Selected(ByVal sender As Object, ByVal e As EventArgs)
        Dim Btn As Button = DirectCast(sender, Button)
        Selection = CType(CByte(Btn.Tag), PhonecallRecord.GenderType)
        Me.Hide()
        ' Raised after Selection is set, so handlers can read the new value.
        RaiseEvent SelectionMade(Me, EventArgs.Empty)
    End Sub
    Public Sub ShowGenderSelection()
        Me.Show()
        If Not Me.Focused Then
            Me.Focus()
        End If
    End Sub
End Class
