' Serializable record of one call's caller and screening details: caller name, number, derived
' location, alert level, gender, age band, rating, category, postal address, prize details,
' inbound flag and the call's recordings. Name, Location and Number are cut to 50 characters on
' assignment, and no setter raises an event; code that changes a property calls
' SignalPropertyChanged to raise PropertyChanged, which PhonecallSession turns into database
' updates. LookupLocation fills Location from the number, first directly and then by rewriting the
' number into international form based on its length. The text helpers turn the enums into display
' strings and throw for values outside them.
<Serializable(), System.ComponentModel.DefaultProperty("Point")> _
Partial Public Class PhonecallRecord

#Region " Events "

    ''' <summary>
    ''' NonSerialized keeps subscribers, such as the owning PhonecallSession, out of the serialized
    ''' data; a deserialized record starts with no handlers.
    ''' </summary>
    <NonSerialized()> _
    Public Event PropertyChanged As EventHandler(Of CallLogEventArgs)

#End Region

#Region " Variables "

    ''' <summary>
    ''' Set only by the constructor and exposed read-only; it keys the CallLogEventArgs and
    ''' PhonecallSession's per-call database updates.
    ''' </summary>
    Private _DbCallGuid As Guid

    ''' <summary>
    ''' Defaults to local time at construction; StartTimeDisplay shows only its time-of-day part.
    ''' </summary>
    Private _StartTime As DateTime = Now
    Private _Name As String
    Private _Location As String ' Derived from Number
    Private _Number As String
    Private _Point As String
    Private _AlertLevel As AlertType
    Private _Gender As GenderType
    Private _AgeRating As AgeCategory
    Private _Screened As Boolean
    Private _Rating As RatingType
    Private _Category As String
    Private _PostalAddress As String
    Private _PrizeDetails As String

    Private _Inbound As Boolean

    ' Recordings for this call
    Private _CallRecordingRecords As New List(Of CallRecordingRecord)

#End Region '  "Variables "

    ' For XScreen
    Public Property CallRecordingRecords() As List(Of CallRecordingRecord)
        Get
            ' Returns the live list, so callers add recordings to it directly; the setter accepts
            ' any list, including Nothing.
            Return _CallRecordingRecords
        End Get
        Set(ByVal value As List(Of CallRecordingRecord))
            _CallRecordingRecords = value
        End Set
    End Property

    ''' <summary>
    ''' Only the Guid is set; strings start as Nothing and every enum at its zero member (None or
    ''' NotSpecified).
    ''' </summary>
    Public Sub New(ByVal callGuid As Guid)
        _DbCallGuid = callGuid
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Browsable(False) hides this from property grids, which show the other public properties.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DbCallGuid() As Guid
        Get
            Return _DbCallGuid
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property StartTime() As Date
        Get
            Return _StartTime
        End Get
        Set(ByVal value As Date)
            _StartTime = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' For example, a 60-character name is stored as its first 50 characters; Nothing and
            ' empty strings are stored unchanged.
            If Not String.IsNullOrEmpty(value) AndAlso value.Length > 50 Then
                value = value.Substring(0, 50)
            End If

            _Name = value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return _Location
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) AndAlso value.Length > 50 Then
                value = value.Substring(0, 50)
            End If

            _Location = value
        End Set
    End Property

    Public Property AlertLevel() As AlertType

        Get
            Return _AlertLevel
        End Get
        Set(ByVal value As AlertType)
            _AlertLevel = value
        End Set

    End Property

    Public Property Number() As String
        Get
            Return _Number
        End Get
        Set(ByVal value As String)
            ' Unlike Name and Location, the length is read without a null check, so the value must
            ' not be Nothing.
            If value.Length > 50 Then
                value = value.Substring(0, 50)
            End If
            _Number = value
        End Set
    End Property

    Public ReadOnly Property StartTimeDisplay() As String
        Get
            ' Formatted with the current culture's long time pattern, without the date.
            Return _StartTime.ToLongTimeString
        End Get
    End Property

    Public Property Point() As String
        Get
            Return _Point
        End Get
        Set(ByVal value As String)
            _Point = value
        End Set
    End Property

    Public Property Screened() As Boolean
        Get
            Return _Screened
        End Get
        Set(ByVal value As Boolean)
            _Screened = value
        End Set
    End Property

    Public Property Rating() As RatingType
        Get
            Return _Rating
        End Get
        Set(ByVal value As RatingType)
            _Rating = value
        End Set
    End Property

    Public Property Inbound() As Boolean
        Get
            Return _Inbound
        End Get
        Set(ByVal value As Boolean)
            _Inbound = value
        End Set
    End Property

    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(ByVal value As String)
            _Category = value
        End Set
    End Property

    Public Property Gender() As GenderType
        Get
            Return _Gender
        End Get
        Set(ByVal value As GenderType)
            _Gender = value
        End Set
    End Property

    Public Property AgeRating() As AgeCategory
        Get
            Return _AgeRating
        End Get
        Set(ByVal value As AgeCategory)
            _AgeRating = value
        End Set
    End Property

    Public Property PostalAddress() As String
        Get
            Return _PostalAddress
        End Get
        Set(ByVal value As String)
            _PostalAddress = value
        End Set
    End Property

    Public Property PrizeDetails() As String
        Get
            Return _PrizeDetails
        End Get
        Set(ByVal value As String)
            _PrizeDetails = value
        End Set
    End Property

#End Region '  "Properties "

    ''' <summary>
    ''' Packs the property identifier and new value with this record's DbCallGuid and ClientGuid;
    ''' setters never call this, so the caller must signal after assigning.
    ''' </summary>
    Public Sub SignalPropertyChanged(ByVal propertyName As CallLogEventArgs.PropertyType, ByVal value As Object)
        OnPropertyChanged(New CallLogEventArgs(DbCallGuid, ClientGuid, propertyName, value))
    End Sub

    Public Sub OnPropertyChanged(ByVal e As CallLogEventArgs)
        ' With no subscribers RaiseEvent does nothing; PhonecallSession's handler persists the
        ' change and forwards it.
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Public Delegate Sub LookupLocationDelegate(ByVal originalNumber As String)

    '   Call this pre-emptively, so that when the screener changes the 
    '   name, that name does not get overwritten. Once the screener changes 
    '   the name, the screening details dialog, closes, signalling that the 
    '   call has been completed.
    Public Sub LookupLocation(ByVal originalNumber As String)
        ' The first lookup uses the current Number property, not the originalNumber argument;
        ' originalNumber is only used in the fallback below.
        Dim result As String = XScreen.Core.Data.Locations.GetLocation(Number)

        '   If the location obtained from the GeoTel file is different, update accordingly.
        If Not String.IsNullOrEmpty(result) AndAlso result <> Location Then
            Location = result
            SignalPropertyChanged(CallLogEventArgs.PropertyType.Location, Location)
        Else
            ' The length picks how originalNumber is rewritten for the international lookup, and
            ' it must not be Nothing. For example, ten-character "0212345678" becomes
            ' "61212345678" and ten-character "2125551234" becomes "12125551234".
            Select Case originalNumber.Length
                Case 10 '   1234567890
                    If originalNumber.StartsWith("0") Then
                        result = XScreen.Core.Data.Locations.GetInternationalLocation("61" & originalNumber.Substring(1), True)
                    Else
                        result = XScreen.Core.Data.Locations.GetInternationalLocation("1" & originalNumber, True)
                    End If

                Case 11 '   11234567890
                    ' An 11-character number starting with 0, such as "01234567890", is looked up
                    ' as "441234567890"; any other 11-character number is looked up unchanged.
                    If originalNumber.StartsWith("0") Then
                        result = XScreen.Core.Data.Locations.GetInternationalLocation("44" & originalNumber.Substring(1), True)
                    Else
                        result = XScreen.Core.Data.Locations.GetInternationalLocation(originalNumber, True)
                    End If
                ' Length 12, like any length not listed, does no second lookup, so result keeps
                ' the value from the first lookup and the check below finds nothing new to apply.
                Case 12 '   112345678900

                Case 13 '   0112345678900
                    ' Lengths 13 and 14 drop the first two characters, 15 drops three and 16 drops
                    ' four before the international lookup.
                    result = XScreen.Core.Data.Locations.GetInternationalLocation(originalNumber.Substring(2), True)
                Case 14 '   001112123456789
                    result = XScreen.Core.Data.Locations.GetInternationalLocation(originalNumber.Substring(2), True)
                Case 15 '   0011112123456789
                    result = XScreen.Core.Data.Locations.GetInternationalLocation(originalNumber.Substring(3), True)
                Case 16 '   +44 (0) 1245 456789
                    result = XScreen.Core.Data.Locations.GetInternationalLocation(originalNumber.Substring(4), True)
            End Select

            If Not String.IsNullOrEmpty(result) Then
                If result <> Location Then
                    Location = result
                    ' Number is replaced by originalNumber only when this fallback finds a new
                    ' location, and the replacement goes through the 50-character cut.
                    Number = originalNumber
                    SignalPropertyChanged(CallLogEventArgs.PropertyType.Location, Location)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Byte-backed; NotSpecified is zero, so it is the value of a new record.
    ''' </summary>
    Public Enum AgeCategory As Byte
        NotSpecified
        LessThan18
        EighteenToTwentyFour
        TwentyFiveToThirtySix
        ThirtySevenToFortyEight
        FortyNineToSixtyFour
        OverSixtyFive
    End Enum

    Public ReadOnly Property RatingText() As String
        Get
            ' Throws NotSupportedException if Rating holds a number outside RatingType, as
            ' GetRatingText does.
            Return GetRatingText(Rating)
        End Get
    End Property

    Public Shared Function GetRatingText(ByVal rating As RatingType) As String
        Select Case rating
            Case RatingType.None
                Return "None"
            Case RatingType.Poor
                Return "Poor"
            Case RatingType.BelowAverage
                Return "Below Average"
            Case RatingType.Average
                Return "Average"
            Case RatingType.Good
                Return "Good"
            Case RatingType.Excellent
                Return "Excellent"
            Case Else
                Throw New NotSupportedException
        End Select
    End Function

    Public ReadOnly Property AlertLevelText() As String
        Get
            Return GetAlertLevelText(AlertLevel)
        End Get
    End Property

    Public Shared Function GetAlertLevelText(ByVal alertLevel As AlertType) As String
        Select Case alertLevel
            Case AlertType.None
                Return "None"
            Case AlertType.Warning
                Return "Warning"
            Case AlertType.Banned
                Return "Banned"
            Case Else
                Throw New NotSupportedException
        End Select
    End Function

    ''' <summary>
    ''' Instance method reading the field directly, unlike the shared rating and alert helpers that
    ''' take the value as an argument; values outside GenderType throw.
    ''' </summary>
    Public Function GetGenderText() As String
        Select Case _Gender
            Case GenderType.None
                Return "None"
            Case GenderType.Female
                Return "Female"
            Case GenderType.Male
                Return "Male"
            Case Else
                Throw New NotSupportedException
        End Select
    End Function

    ''' <summary>
    ''' Byte-backed with values 0 to 5 in rising order, None first, so comparisons between ratings
    ''' follow this order.
    ''' </summary>
    Public Enum RatingType As Byte
        None ' Perhaps for callers set up internally, like party line
        Poor
        BelowAverage
        Average
        Good
        Excellent
    End Enum

    ''' <summary>
    ''' Integer-backed, unlike the other enums here; PhonecallSession stores changes to it against
    ''' the caller's number rather than the call.
    ''' </summary>
    Public Enum AlertType
        None ' Perhaps for callers set up internally, like party line
        Warning
        Banned
    End Enum
    Public Enum GenderType As Byte
        None
        Male
        Female
    End Enum

End Class
