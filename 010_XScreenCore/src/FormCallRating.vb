''' <summary>
''' Rating popup of the call details, in the pattern of FormCallAlertLevel: one button per rating,
''' "-" for none and "1" to "5" for Poor to Excellent.
''' </summary>
Friend Class FormCallRating
    Inherits System.Windows.Forms.Form
    Friend Event SelectionMade As EventHandler
    Private _Selection As String = "-"

    Public Sub New()
        InitializeComponent()
        For Each rating As PhonecallRecord.RatingType In [Enum].GetValues(GetType(PhonecallRecord.RatingType))
            Dim ratingButton As New Button
            ratingButton.Tag = IIf(rating = PhonecallRecord.RatingType.None, "-", CInt(rating).ToString).ToString
            ratingButton.Text = CStr(ratingButton.Tag)
            ratingButton.Size = New Size(36, 36)
            AddHandler ratingButton.Click, AddressOf Rating_Selected
            Me.FlowLayoutPanel1.Controls.Add(ratingButton)
        Next
    End Sub

    Private Sub FormCallRating_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.Hide()
    End Sub

    ''' <summary>
    ''' "-" or a rating number. A rating name such as "Average" (the enum's text) is taken as its
    ''' number, so "Average" reads back as "3"; the matching button gets the focus.
    ''' </summary>
    Public Property Selection() As String
        Get
            Return _Selection
        End Get
        Set(ByVal value As String)
            Dim rating As PhonecallRecord.RatingType
            If [Enum].TryParse(value, rating) AndAlso rating <> PhonecallRecord.RatingType.None Then value = CInt(rating).ToString
            _Selection = value
            For Each ratingButton As Control In Me.FlowLayoutPanel1.Controls
                If CStr(ratingButton.Tag) = value Then ratingButton.Select()
            Next
        End Set
    End Property

    Private Sub Rating_Selected(ByVal sender As Object, ByVal e As EventArgs)
        Me.Selection = CStr(CType(sender, Button).Tag)
        Me.Hide()
        RaiseEvent SelectionMade(Me, EventArgs.Empty)
    End Sub

    Public Sub ShowRatingSelection()
        Me.Show()
        If Not Me.Focused Then
            Me.Focus()
        End If
    End Sub
End Class
