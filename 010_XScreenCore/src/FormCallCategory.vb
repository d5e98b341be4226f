''' <summary>
''' Pop-up picker whose buttons carry category values in their Tag; a click stores that value in
''' Selection, hides the form and raises SelectionMade, and the form also hides whenever it loses
''' activation.
''' </summary>
Friend Class FormCallCategory

    Public Sub New()
        InitializeComponent()
        ' Every control in the table layout is taken as a Button, so any other control there would
        ' fail this loop's conversion.
        For Each category As Button In TableLayoutPanel1.Controls
            AddHandler category.Click, AddressOf Category_Selected
        Next
    End Sub

    Private Sub FormCallCategory_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.Hide()
    End Sub

    Friend Event SelectionMade As EventHandler

    Private _Selection As String
    Public Property Selection As String
        Get
            Return _Selection
        End Get
        Set(ByVal value As String)
            _Selection = value
            For Each category As Button In TableLayoutPanel1.Controls
                ' An empty or Nothing selection focuses a button whose Tag is empty; otherwise the
                ' first button whose Tag equals the selection gets focus.
                If (String.IsNullOrEmpty(_Selection) AndAlso String.IsNullOrEmpty(CStr(category.Tag))) OrElse CStr(category.Tag) = _Selection Then
                    category.Select()
                    Exit For
                End If
            Next
        End Set
    End Property

    Private Sub Category_Selected(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newSelection As Button = DirectCast(sender, Button)
        Selection = CStr(newSelection.Tag)
        Me.Hide()
        ' Raised after Selection is set, so handlers can read the new value.
        RaiseEvent SelectionMade(Me, EventArgs.Empty)
    End Sub

    Public Sub ShowCategorySelection()
        Me.Show()
        If Not Me.Focused Then Me.Focus()
    End Sub

End Class
