''' <summary>
''' The age popup of the call details: FormCallAge's age entry (years typed, Enter to accept),
''' given to the caller as the age band the record stores.
''' </summary>
Friend Class FormAgeCategory
    Inherits FormCallAge

    ''' <summary>
    ''' Reads the entered age as its band: 0 (nothing entered) is NotSpecified, and FormCallAge's
    ''' 255 for ages over 150 falls in OverSixtyFive. Setting a band clears the entry box.
    ''' </summary>
    Public Shadows Property Selection() As PhonecallRecord.AgeCategory
        Get
            Select Case MyBase.Selection
                Case 0 : Return PhonecallRecord.AgeCategory.NotSpecified
                Case Is < 18 : Return PhonecallRecord.AgeCategory.LessThan18
                Case Is <= 24 : Return PhonecallRecord.AgeCategory.EighteenToTwentyFour
                Case Is <= 36 : Return PhonecallRecord.AgeCategory.TwentyFiveToThirtySix
                Case Is <= 48 : Return PhonecallRecord.AgeCategory.ThirtySevenToFortyEight
                Case Is <= 64 : Return PhonecallRecord.AgeCategory.FortyNineToSixtyFour
                Case Else : Return PhonecallRecord.AgeCategory.OverSixtyFive
            End Select
        End Get
        Set(ByVal value As PhonecallRecord.AgeCategory)
            TextBoxAge.Text = String.Empty
        End Set
    End Property

    Public Sub ShowRatingSelection()
        ShowAgeSelection()
    End Sub

End Class
