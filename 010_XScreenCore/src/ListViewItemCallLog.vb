' Wraps call-log and directory data as ListView rows and sorts those rows. ListViewItemCallLog
' mirrors one PhonecallRecord. It copies the record's fields into its sub-items and lets callers
' push typed edits into the record. When the record raises PropertyChanged, it saves changes made
' by this client, redraws the row and notifies its owner. ListViewItemDirectory shows an entry
' built from either a database row or a call-provider address book entry, and remembers which
' source it came from. ListViewItemComparer orders either kind of row by one column and direction,
' using the call's own data for the time and number columns.
Imports VelroTo.Common

Public Class ListViewItemCallLog
    Inherits ListViewItem
    ''' <summary>
    ''' Signature of the owner's callback, invoked with this item as sender after each record change
    ''' has been handled.
    ''' </summary>
    Delegate Sub PropertyChangedDelegate(ByVal sender As Object, ByVal e As CallLogEventArgs)
    ''' <summary>
    ''' Matches the signature of UpdatePhoneCallProperty.
    ''' </summary>
    Delegate Sub UpdatePhoneCallPropertyDelegate(ByVal propertyName As CallLogEventArgs.PropertyType, ByVal propertyValue As Object)

    ''' <summary>
    ''' WithEvents lets the Handles clause on _Phonecall_PropertyChanged subscribe to this record;
    ''' it is assigned only in the constructor.
    ''' </summary>
    Private WithEvents _PhonecallRecord As PhonecallRecord

    ''' <summary>
    ''' Sub-item slots in column order: icon 0, audio icon 1, time 2, name 3, location 4, number 5,
    ''' rating 6; ListViewItemComparer relies on 2 and 5 being time and number.
    ''' </summary>
    Private ReadOnly _Icon As ListViewItem.ListViewSubItem
    Private ReadOnly _IconAudio As ListViewItem.ListViewSubItem
    Private ReadOnly _Time As ListViewItem.ListViewSubItem
    Private ReadOnly _Name As ListViewItem.ListViewSubItem
    Private ReadOnly _Location As ListViewItem.ListViewSubItem
    Private ReadOnly _Number As ListViewItem.ListViewSubItem
    Private ReadOnly _Rating As ListViewItem.ListViewSubItem

    Private _propertyChangedCallback As PropertyChangedDelegate

    Public Sub New(ByVal pc As PhonecallRecord, _
                   ByVal propertyChangedCallback As PropertyChangedDelegate)
        MyBase.New("")

        _PhonecallRecord = pc

        ' Sub-item 0 is the cell the base constructor already created, and each later one is
        ' appended, so a slot's index equals its column.
        Me._Icon = Me.SubItems(0)
        Me._IconAudio = Me.SubItems.Add("")
        Me._Time = Me.SubItems.Add("")
        Me._Name = Me.SubItems.Add("")
        Me._Location = Me.SubItems.Add("")
        Me._Number = Me.SubItems.Add("")
        Me._Rating = Me.SubItems.Add("")

        Me._propertyChangedCallback = propertyChangedCallback

        ' Runs before the item is in any ListView, so the layout suspend inside RefreshLogEntry is
        ' skipped here.
        Me.RefreshLogEntry()
    End Sub

    ''' <summary>
    ''' Re-reads every displayed field from the record and picks the row icon, so it can follow any
    ''' change.
    ''' </summary>
    Public Sub RefreshLogEntry()
        If MyBase.ListView IsNot Nothing Then MyBase.ListView.SuspendLayout()
        With Me._PhonecallRecord
            Me._Time.Text = .StartTimeDisplay
            Me._Name.Text = .Name
            Me._Location.Text = .Location
            ' Direction prefix: an inbound call to 123 shows as ">123", an outbound one as "<123".
            Me._Number.Text = String.Format("{0}{1}", CStr(IIf(Me._PhonecallRecord.Inbound, ">", "<")), .Number)
            Me._Rating.Text = .RatingText
            ' A call with prize details shows the "prize" image; otherwise the key is the alert
            ' level's integer value as text, e.g. an AlertType worth 2 gives key "2", so the image
            ' list needs a key for each alert value.
            If String.IsNullOrEmpty(Phonecall.PrizeDetails) Then
                MyBase.ImageKey = CStr(CInt(Me._PhonecallRecord.AlertLevel))
            Else
                MyBase.ImageKey = "prize"
            End If
        End With
        If MyBase.ListView IsNot Nothing Then MyBase.ListView.ResumeLayout()
    End Sub

    Public ReadOnly Property Phonecall As PhonecallRecord
        Get
            Return Me._PhonecallRecord
        End Get
    End Property

    Private Sub _Phonecall_PropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs) Handles _PhonecallRecord.PropertyChanged
        ' Only changes stamped with this client's guid are written to the database; other changes
        ' are just displayed and forwarded.
        If e.SendingGuid = Globals.ClientGuid Then
            Select Case e.PropertyName
                Case CallLogEventArgs.PropertyType.AlertLevel
                    ' Alert level is stored against the call's number, while every other property
                    ' is stored against the call's DbCallGuid.
                    Data.Alert.UpdateAlertLevel(Me._PhonecallRecord.Number, CType(e.PropertyValue, PhonecallRecord.AlertType))
                Case Else
                    Data.Call.UpdateCallProperty(Me._PhonecallRecord.DbCallGuid, e.PropertyName, e.PropertyValue)
            End Select
        End If

        ' Refresh and callback run for every change, after any database write above.
        RefreshLogEntry()
        If Not _propertyChangedCallback Is Nothing Then
            _propertyChangedCallback(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Routes an edit by property type to the matching record property, converting the value to
    ''' that property's type; an unconvertible value makes the CType call throw.
    ''' </summary>
    Public Sub UpdatePhoneCallProperty(ByVal propertyName As CallLogEventArgs.PropertyType, ByVal propertyValue As Object)
        Select Case propertyName
            Case CallLogEventArgs.PropertyType.Name : Me._PhonecallRecord.Name = CType(propertyValue, String)
            Case CallLogEventArgs.PropertyType.Location : Me._PhonecallRecord.Location = CType(propertyValue, String)
            Case CallLogEventArgs.PropertyType.Number : Me._PhonecallRecord.Number = CType(propertyValue, String)
            Case CallLogEventArgs.PropertyType.Point : Me._PhonecallRecord.Point = CType(propertyValue, String)
            Case CallLogEventArgs.PropertyType.Rating : Me._PhonecallRecord.Rating = CType(propertyValue, PhonecallRecord.RatingType)
            Case CallLogEventArgs.PropertyType.Screened : Me._PhonecallRecord.Screened = CType(propertyValue, Boolean)
            Case CallLogEventArgs.PropertyType.Gender : Me._PhonecallRecord.Gender = CType(propertyValue, PhonecallRecord.GenderType)
            Case CallLogEventArgs.PropertyType.AlertLevel : Me._PhonecallRecord.AlertLevel = CType(propertyValue, PhonecallRecord.AlertType)
            Case CallLogEventArgs.PropertyType.PostalAddress : Me._PhonecallRecord.PostalAddress = CType(propertyValue, String)
            Case CallLogEventArgs.PropertyType.PrizeDetails : Me._PhonecallRecord.PrizeDetails = CType(propertyValue, String)
            Case CallLogEventArgs.PropertyType.Category : Me._PhonecallRecord.Category = CType(propertyValue, String)
            ' The AgeCategory type sets the record's AgeRating property.
            Case CallLogEventArgs.PropertyType.AgeCategory : Me._PhonecallRecord.AgeRating = CType(propertyValue, PhonecallRecord.AgeCategory)
            Case Else
                ' Unknown property types are only logged, and the row is still refreshed below.
                Log.General.WriteVerbose("Unexpected Phonecall_PropertyChanged - {0} - Change {1}", propertyName, propertyValue)
        End Select

        Me.RefreshLogEntry()
    End Sub
End Class


''' <summary>
''' Item sorter for a ListView holding either row class, set up with one column and direction.
''' </summary>
Friend Class ListViewItemComparer
    Implements IComparer
    Public ReadOnly column As Integer
    Public ReadOnly order As SortOrder

    ''' <summary>
    ''' Leaves order at SortOrder.None; since Compare uses x-before-y only for Ascending, this sorts
    ''' like descending.
    ''' </summary>
    Public Sub New()
        column = 0
    End Sub

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
        Me.column = column
        Me.order = order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' This dispatches on the type name of x only, and y is assumed to be the same row
        ' type. Call-log columns 2 and 5 compare StartTime and Number. Other call-log columns
        ' and all directory columns fall through to the sub-item text below. Any other item
        ' type throws.
        Select Case TypeName(x)
            Case GetType(ListViewItemCallLog).Name
                Select Case Me.column
                    Case 2  'Time
                        If Me.order = SortOrder.Ascending Then
                            ' Compares the real start times, not the displayed text, so the order
                            ' does not depend on the display format.
                            Return Date.Compare(CType(x, ListViewItemCallLog).Phonecall.StartTime, CType(y, ListViewItemCallLog).Phonecall.StartTime)
                        Else
                            Return Date.Compare(CType(y, ListViewItemCallLog).Phonecall.StartTime, CType(x, ListViewItemCallLog).Phonecall.StartTime)
                        End If

                    Case 5  'Number
                        If Me.order = SortOrder.Ascending Then
                            ' Compares the bare number without the cell's direction prefix,
                            ' case-insensitively, so ">123" and "<123" rows sort together.
                            Return String.Compare(CType(x, ListViewItemCallLog).Phonecall.Number, CType(y, ListViewItemCallLog).Phonecall.Number, True)
                        Else
                            Return String.Compare(CType(y, ListViewItemCallLog).Phonecall.Number, CType(x, ListViewItemCallLog).Phonecall.Number, True)
                        End If
                End Select
            Case GetType(ListViewItemDirectory).Name
            Case Else
                Throw New System.NotImplementedException
        End Select

        ' Case-insensitive text compare of the chosen cell; column must be below the row's
        ' sub-item count (7 for call-log rows, 5 for directory rows) or SubItems throws.
        If Me.order = SortOrder.Ascending Then
            Return String.Compare(CType(x, ListViewItem).SubItems(column).Text, CType(y, ListViewItem).SubItems(column).Text, True)
        Else
            Return String.Compare(CType(y, ListViewItem).SubItems(column).Text, CType(x, ListViewItem).SubItems(column).Text, True)
        End If
    End Function
End Class


''' <summary>
''' Directory row with sub-items icon 0, name 1, location 2, number 3 and notes 4; Tag holds the
''' source object.
''' </summary>
Public Class ListViewItemDirectory
    Inherits ListViewItem

    Enum EntryType As Integer
        Database = 0
        CallProvider = 1
    End Enum

    Private ReadOnly _Icon As ListViewItem.ListViewSubItem
    Private ReadOnly _Name As ListViewItem.ListViewSubItem
    Private ReadOnly _Location As ListViewItem.ListViewSubItem
    Private ReadOnly _Number As ListViewItem.ListViewSubItem
    Private ReadOnly _Notes As ListViewItem.ListViewSubItem
    ''' <summary>
    ''' Raw number kept apart from the cell text and returned by the Number property.
    ''' </summary>
    Private _NumberValue As String

    Public ReadOnly EntryGuid As Guid                   'The entryguid of entries loaded from the database
    Private _callProviderId As Integer                  'The phonecallproviderid of entries loaded from callproviders
    Private _entryType As EntryType                     'The current entries type
    Private _callProviderType As String                 'When the entry is from a callprovider, this holds the type of callprovider displayed in ListViewItemDirectory as part of the CallProviderAddressBookEntry

    Public ReadOnly Property EntrySource() As EntryType
        Get
            Return Me._entryType
        End Get
    End Property
    ''' <summary>
    ''' This id is synonymous with providerid when retrieving callprovider entries
    ''' </summary>
    Public ReadOnly Property CallProviderId() As Integer
        Get
            Return Me._callProviderId
        End Get
    End Property

    Public Sub New(ByVal row As System.Data.DataRow)
        MyBase.New("")

        ' The entryguid column is converted implicitly to Guid, so a row without a usable value
        ' fails here.
        Me.EntryGuid = row("entryguid")
        Me._Icon = SubItems(0)
        Me._Name = SubItems.Add("")
        Me._Location = SubItems.Add("")
        Me._Number = SubItems.Add("")
        Me._Notes = SubItems.Add("")
        Me.Tag = row

        Me.RefreshEntry(row)
    End Sub

    Public Sub New(ByVal entry As CallProviderAddressBookEntry)
        MyBase.New("")

        Me.EntryGuid = entry.InternalId
        Me._Icon = SubItems(0)
        Me._Name = SubItems.Add("")
        Me._Location = SubItems.Add("")
        Me._Number = SubItems.Add("")
        Me._Notes = SubItems.Add("")
        Me.Tag = entry

        Me.RefreshEntry(entry)
    End Sub

    Public Sub RefreshEntry(ByVal row As System.Data.DataRow)
        If MyBase.ListView IsNot Nothing Then MyBase.ListView.SuspendLayout()
        ' Name and number are converted with no DBNull check, so those columns must hold values;
        ' location and notes become an empty string when DBNull.
        Me._Name.Text = CStr(row("Name"))
        Me._Location.Text = CStr(IIf(IsDBNull(row("Location")), "", row("Location")))
        Me._NumberValue = CStr(row("number"))
        Me._Number.Text = Me._NumberValue
        Me._Notes.Text = CStr(IIf(IsDBNull(row("notes")), "", row("notes")))
        Me._entryType = ListViewItemDirectory.EntryType.Database
        If MyBase.ListView IsNot Nothing Then MyBase.ListView.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Location is left blank; the entry's Level fills the notes cell and is also kept as the
    ''' provider type.
    ''' </summary>
    Public Sub RefreshEntry(ByVal entry As CallProviderAddressBookEntry)
        If MyBase.ListView IsNot Nothing Then MyBase.ListView.SuspendLayout()
        Me._Name.Text = entry.Name
        Me._Location.Text = String.Empty
        Me._NumberValue = entry.Number
        Me._Number.Text = entry.Number
        Me._Notes.Text = entry.Level
        ' The entry's Id becomes CallProviderId and marks the row as coming from a call provider.
        Me._callProviderId = entry.Id
        Me._callProviderType = entry.Level
        Me._entryType = ListViewItemDirectory.EntryType.CallProvider
        Me.Tag = entry
        If MyBase.ListView IsNot Nothing Then MyBase.ListView.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Number as last copied from either source, without any prefix.
    ''' </summary>
    Public ReadOnly Property Number() As String
        Get
            Return Me._NumberValue
        End Get
    End Property

End Class
