''' <summary>
''' Shows earlier calls that match a given phone call, either by caller number or by caller name.
''' Populate must run first: it fetches both history tables up front, so the radio buttons only
''' choose which cached table PopulateGrid draws. Clicking a column re-sorts the list through
''' ListViewSorter. Dial leaves the actual dialing to whoever handles the event.
''' </summary>
<CLSCompliant(False)> _
Public Class DialogCallerHistory

    ''' <summary>
    ''' Carries no arguments, so a handler must already know which call to dial.
    ''' </summary>
    Friend Event Dial()

    Public WithEvents _CallProvider As CallProvider

    Private _Phonecall As PhonecallRecord
    Private _DTByNumber As DataTable
    Private _DTByName As DataTable

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Populate(ByVal cp As CallProvider, ByVal pc As PhonecallRecord)

        _CallProvider = cp
        _Phonecall = pc

        _DTByNumber = Data.Call.GetCallsByNumber(pc.Number, Data.CoreDataProvider.DataGroup)
        _DTByName = Data.Call.GetCallsByName(pc.Name, Data.CoreDataProvider.DataGroup)

        ' The designer captions act as format templates, so the name and number are filled into
        ' their placeholders and the filled text replaces the template.
        RadioButtonByName.Text = String.Format(RadioButtonByName.Text, pc.Name)
        RadioButtonByNumber.Text = String.Format(RadioButtonByNumber.Text, pc.Number)

        ' Setting Checked to the value it already has raises no CheckedChanged, so the number list
        ' is drawn directly here. Otherwise, checking the button lets its handler draw the list.
        If RadioButtonByNumber.Checked = True Then
            PopulateGrid(_DTByNumber)
        Else
            RadioButtonByNumber.Checked = True
        End If
    End Sub

    Private Sub ButtonDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDial.Click
        RaiseEvent Dial()

    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        ' Hides rather than closes, so the same instance can be populated and shown again.
        Me.Hide()
    End Sub

    Private Sub RadioButtonByName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonByName.CheckedChanged
        If RadioButtonByName.Checked Then
            PopulateGrid(_DTByName)
        End If
    End Sub

    Private Sub RadioButtonByNumber_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonByNumber.CheckedChanged
        If RadioButtonByNumber.Checked Then
            PopulateGrid(_DTByNumber)
        End If
    End Sub

    Private Sub PopulateGrid(ByVal dt As DataTable)

        'Clear the listview...
        lvHistory.Items.Clear()
        'And databind...
        Dim lvi As ListViewItem
        For Each dr As DataRow In dt.Rows

            lvi = New ListViewItem
            ' Columns are filled in this order: start time, name, location, direction, point,
            ' number and prize details. Null text fields become empty strings, while starttime and
            ' inbound are converted without a null check.
            lvi.Text = Format(CDate(dr("starttime")), "yyyy-MM-dd HH:mm")
            lvi.SubItems.Add(CStr(IIf(IsDBNull(dr("name")), "", dr("name"))))
            lvi.SubItems.Add(CStr(IIf(IsDBNull(dr("location")), "", dr("location"))))
            If CBool(dr("inbound")) Then
                lvi.SubItems.Add("Inbound")
            Else
                lvi.SubItems.Add("Outbound")
            End If
            ' Multi-line point text is flattened, so the two lines North and Gate become "North /
            ' Gate".
            lvi.SubItems.Add(CStr(IIf(IsDBNull(dr("point")), "", dr("point"))).Replace(Chr(13) & Chr(10), " / "))
            lvi.SubItems.Add(CStr(IIf(IsDBNull(dr("number")), "", dr("number"))))
            lvi.SubItems.Add(CStr(IIf(IsDBNull(dr("prizedetails")), "", dr("prizedetails"))))

            lvHistory.Items.Add(lvi)

        Next
        AutosizeListView(lvHistory)

    End Sub

    Private Overloads Sub lvHistory_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvHistory.ColumnClick
        ' Static locals keep the last sorted column and its direction between clicks. The value -1
        ' means no column has been sorted yet, so the first click always takes a default
        ' direction.
        Static iChosenColumn As Integer = -1
        Static dir As ListViewSorter.sortDirection

        'Detemine asc or desc... 
        If iChosenColumn = e.Column Then
            'Same column - swap asc/desc
            If dir = ListViewSorter.sortDirection.Ascending Then
                dir = ListViewSorter.sortDirection.Descending
            Else
                dir = ListViewSorter.sortDirection.Ascending
            End If
        Else
            If e.Column = ColumnHeaderDate.Index Then
                'Change date column default to desc...
                dir = ListViewSorter.sortDirection.Descending
            Else
                'Other columns default to asc...
                dir = ListViewSorter.sortDirection.Ascending
            End If
        End If

        ' Every column is compared as text, and the yyyy-MM-dd HH:mm date format still sorts
        ' chronologically that way.
        Dim numericYesNo As Boolean = False
        Dim lvs As ListViewSorter
        lvs = New ListViewSorter(e.Column, dir, numericYesNo)
        lvHistory.ListViewItemSorter = lvs
        iChosenColumn = e.Column ' Store for check next time.

    End Sub

    Private Sub AutosizeListView(ByRef lv As ListView)
        Try
            lv.SuspendLayout()
            For Each lvh As ColumnHeader In lv.Columns
                ' The value -2 auto-sizes the column to its heading. On NT 5.x, the first column
                ' then gets two extra pixels when its resulting width is positive.
                lvh.Width = -2
                If lvh.Index = 0 AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major = 5 AndAlso lvh.Width > 0 Then
                    lvh.Width += 2
                End If
            Next
            lv.ResumeLayout()
        Catch ex As Exception
        End Try
    End Sub

End Class
