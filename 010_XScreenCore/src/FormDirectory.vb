' Shows a phone directory in a sortable list view, one directory group at a time, and lets the
' user add, edit, delete and dial entries. Database groups come from Data.Directory and one extra
' group comes from the CallProvider's address book. Choosing a group in ComboBoxGroup starts a
' BackgroundWorker that builds a fresh Guid-keyed dictionary of list items off the UI thread;
' DirectoryFilledUI then copies it into the list view, or starts again if the group changed
' meanwhile. Local changes are announced through CallProvider.DirectoryEntryChanged tagged with
' Globals.ClientGuid, and changes announced by other clients arrive through the DirectoryEntry
' event and are applied on the form's thread.
Imports VelroTo.Common
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data.sqlclient
Imports SortOrder = System.Windows.Forms.SortOrder
Imports XScreen.Core.Data

Public Class FormDirectory
    Private Const RECENTSPANHOURS As Integer = 6

    ''' <summary>
    ''' Carries no entry data; handlers can read the single selected row through SelectedEntry.
    ''' </summary>
    Public Event DialSelected As EventHandler

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ListViewDirectory.OwnerDraw = True
        ' Starts sorted by column 1 ascending, because column 0 holds the state image.
        Me.ListViewDirectory.ListViewItemSorter = New ListViewItemComparer(1, SortOrder.Ascending)
    End Sub

    ''' <summary>
    ''' Re-sorts on a header click: clicking the column already sorted flips its order, and any
    ''' other column starts ascending. For example, with column 2 sorted ascending, clicking column
    ''' 2 gives descending, and clicking column 3 then gives column 3 ascending.
    ''' </summary>
    Private Sub ListViewDirectory_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles ListViewDirectory.ColumnClick
        Dim column As Integer = e.Column
        If column = 0 Then Exit Sub 'ignore clicking on state image   
        Dim newOrder As SortOrder = SortOrder.Ascending
        ' toggle order if current sort colum is clicked     
        Dim comparer As ListViewItemComparer = TryCast(Me.ListViewDirectory.ListViewItemSorter, _
        ListViewItemComparer)
        If Not comparer Is Nothing AndAlso comparer.Column = column Then
            If comparer.Order = _
            SortOrder.Ascending Then
                newOrder = SortOrder.Descending
            Else
                newOrder = SortOrder.Ascending
            End If
        End If
        ' A new comparer is assigned rather than the old one changed, so the list view sorts
        ' again. DrawColumnHeader reads this comparer to place the arrow.
        Me.ListViewDirectory.ListViewItemSorter = New ListViewItemComparer(column, newOrder)
        ' Repaints the headers so the arrow moves to the new column and direction.
        Me.ListViewDirectory.Refresh()
    End Sub

    Private Sub ListViewDirectory_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewDirectory.DoubleClick
        If Me.ListViewDirectory.SelectedItems.Count = 1 Then
            EditEntry(CType(Me.ListViewDirectory.SelectedItems(0), ListViewItemDirectory))
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected. Multi-selection therefore counts as no
    ''' selection.
    ''' </summary>
    Public ReadOnly Property SelectedEntry() As ListViewItemDirectory
        Get
            If Me.ListViewDirectory.SelectedItems.Count = 1 Then
                Return CType(Me.ListViewDirectory.SelectedItems(0), ListViewItemDirectory)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Wraps a database row in a list item and records it in both the entry dictionary and the set
    ''' of normalized numbers. Any failure, including a Guid already in the dictionary, is logged
    ''' and yields Nothing, so callers must allow for a Nothing result.
    ''' </summary>
    Private Function AddDirectoryEntry(ByVal directoryEntry As DataRow) As ListViewItemDirectory
        Try
            Dim newEntry As New ListViewItemDirectory(directoryEntry)
            _DirectoryEntries.Add(newEntry.EntryGuid, newEntry)
            ' Numbers are normalized by removing spaces, so "555 1234" and "5551234" count as the
            ' same number in duplicate checks.
            Dim num As String = newEntry.Number.Replace(" ", String.Empty).Trim
            If Not _UniqueDirectoryNumbers.Contains(num) Then
                _UniqueDirectoryNumbers.Add(num)
            End If
            Return newEntry
        Catch ex As Exception
            Log.General.WriteError("AddDirectoryEntry - {0}", ex.ToString)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Call-provider counterpart of the DataRow overload, with the same bookkeeping and the same
    ''' Nothing result on failure.
    ''' </summary>
    Private Function AddDirectoryEntry(ByVal directoryEntry As CallProviderAddressBookEntry) As ListViewItemDirectory
        Try
            Dim newEntry As New ListViewItemDirectory(directoryEntry)
            _DirectoryEntries.Add(newEntry.EntryGuid, newEntry)
            Dim num As String = newEntry.Number.Replace(" ", String.Empty).Trim
            If Not _UniqueDirectoryNumbers.Contains(num) Then
                _UniqueDirectoryNumbers.Add(num)
            End If
            Return newEntry
        Catch ex As Exception
            Log.General.WriteError("AddDirectoryEntry - {0}", ex.ToString)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Empties the list and rebuilds the group combo, selecting selectDirectory when it names a
    ''' group, or else "General". Setting SelectedIndex on the freshly cleared combo raises
    ''' ComboBoxGroup_SelectedIndexChanged, and that handler reloads the list, so callers use Clear
    ''' to switch or reload the shown group.
    ''' </summary>
    Public Sub Clear(ByVal selectDirectory As String)
        Try
            Me.ListViewDirectory.Items.Clear()
            ' A fill that is still running fills its own new dictionary, so it is left alone.
            If _fillDirectoryWorker Is Nothing OrElse Not _fillDirectoryWorker.IsBusy Then _DirectoryEntries.Clear()

            Me.ComboBoxGroup.Items.Clear()
            ' "General" is always index 0. That is the fallback at the end, and database rows with
            ' that name are skipped below so it appears only once; the match ignores case.
            Me.ComboBoxGroup.Items.Add("General")

            ' In Lite mode only "General" is offered, and the combo is disabled.
            If Not Licensing.Lite Then
                Dim dirTable As DataTable = Data.Directory.GetDirectories
                For Each dirRow As DataRow In dirTable.Rows
                    If Not String.Equals(CType(dirRow.Item("directoryGroup"), String), "General", StringComparison.CurrentCultureIgnoreCase) Then
                        Dim newIndex As Integer = Me.ComboBoxGroup.Items.Add(CType(dirRow.Item("directoryGroup"), String))
                        If String.Equals(CType(dirRow.Item("directoryGroup"), String), selectDirectory, StringComparison.CurrentCultureIgnoreCase) Then
                            Me.ComboBoxGroup.SelectedIndex = newIndex
                        End If
                    End If
                Next
                ' The call provider's address book appears as one extra group after the database
                ' groups, and only when it has a name.
                If Not String.IsNullOrEmpty(_CallProvider.CallProviderDirectoryName) Then
                    Dim newIndex As Integer = Me.ComboBoxGroup.Items.Add(_CallProvider.CallProviderDirectoryName)
                    If String.Equals(_CallProvider.CallProviderDirectoryName, selectDirectory, StringComparison.CurrentCultureIgnoreCase) Then
                        Me.ComboBoxGroup.SelectedIndex = newIndex
                    End If
                End If
            Else
                Me.ComboBoxGroup.Enabled = False
            End If

            ' Nothing matched, for example when selectDirectory is Nothing as DeleteEntry passes,
            ' so index 0 ("General") is selected.
            If Me.ComboBoxGroup.SelectedIndex < 0 Then Me.ComboBoxGroup.SelectedIndex = 0

        Catch ex As SqlClient.SqlException
            Log.General.WriteError(ex.Message)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the last row in the current sort order and scrolls it into view, clearing any
    ''' earlier selection first.
    ''' </summary>
    Public Sub SelectLast()
        If Me.ListViewDirectory.Items.Count > 0 Then
            Me.ListViewDirectory.SelectedItems.Clear()
            Me.ListViewDirectory.Items(Me.ListViewDirectory.Items.Count - 1).Selected = True
            Me.ListViewDirectory.Items(Me.ListViewDirectory.Items.Count - 1).EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' Refresh paints the label before the form is disabled. The form stays disabled until
    ''' DirectoryFilledUI re-enables it.
    ''' </summary>
    Private Sub ShowPopulatingLabel()
        Me.labelPopulating.Visible = True
        Me.Refresh()
        Me.Enabled = False
    End Sub

    ''' <summary>
    ''' The Guid-keyed entries of the shown group. RefillDirectory replaces this instance on the
    ''' worker thread, and DirectoryFilledUI copies it into the list view.
    ''' </summary>
    Private _DirectoryEntries As New Dictionary(Of Guid, ListViewItemDirectory)
    ''' <summary>
    ''' Space-free numbers of the loaded entries, checked by AcceptDuplicate and kept current by
    ''' DeleteEntry.
    ''' </summary>
    Private _UniqueDirectoryNumbers As New List(Of String) ' Used with acceptDuplicate()
    Private _fillDirectoryWorker As BackgroundWorker
    ''' <summary>
    ''' Set when the group changes while a fill is running. DirectoryFilledUI then discards that
    ''' fill's result and starts one for the current group.
    ''' </summary>
    Private _refillPending As Boolean
    ''' <summary>
    ''' Reloads the list for the group now shown in the combo. Only one worker runs at a time: a
    ''' change during a fill only raises _refillPending.
    ''' </summary>
    Private Sub ComboBoxGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxGroup.SelectedIndexChanged
        Try
            Me.ListViewDirectory.SelectedIndices.Clear()
            Me.ListViewDirectory.Items.Clear()
            ' A fill that is still running finishes first; the shown group is loaded after it.
            If _fillDirectoryWorker IsNot Nothing AndAlso _fillDirectoryWorker.IsBusy Then
                _refillPending = True
                Exit Sub
            End If
            ' The number set is reset here, on the UI thread, before the worker refills it through
            ' AddDirectoryEntry.
            _UniqueDirectoryNumbers.Clear()

            _fillDirectoryWorker = New BackgroundWorker
            _fillDirectoryWorker.WorkerSupportsCancellation = True
            AddHandler _fillDirectoryWorker.DoWork, AddressOf Me.RefillDirectory
            AddHandler _fillDirectoryWorker.RunWorkerCompleted, AddressOf Me.DirectoryFilled
            ' The group name is passed as the worker argument, so the fill loads the group chosen
            ' at this moment even if the combo changes later.
            _fillDirectoryWorker.RunWorkerAsync(Me.ComboBoxGroup.Text)

        Catch ex As Exception
            Log.General.WriteError("Error attempting to fill directory - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the worker finishes and marshals the UI update onto the form's thread.
    ''' </summary>
    Private Sub DirectoryFilled(ByVal sender As System.Object, _
        ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Me.Invoke(New MethodInvoker(AddressOf DirectoryFilledUI))
    End Sub

    ''' <summary>
    ''' Lists the loaded entries only if no newer group was requested, since otherwise they belong
    ''' to the old group. In every case it re-enables the form and hides the label. If a refill is
    ''' pending, it clears the flag and restarts the fill for the current group, so a burst of group
    ''' changes ends with exactly the last group loaded.
    ''' </summary>
    Private Sub DirectoryFilledUI()
        Try
            If Not _refillPending Then
                ' The array length is Count - 1 in VB bounds, so an empty dictionary gives an
                ' empty array and AddRange adds nothing.
                Dim entries(_DirectoryEntries.Count - 1) As ListViewItemDirectory
                _DirectoryEntries.Values.CopyTo(entries, 0)
                Me.ListViewDirectory.Items.AddRange(entries)
                ' Reassigning the sorter makes the list view sort again, so the newly added items
                ' follow the current column and order.
                Me.ListViewDirectory.ListViewItemSorter = Me.ListViewDirectory.ListViewItemSorter
            End If
            Me.Enabled = True
            Me.labelPopulating.Visible = False
            _fillDirectoryWorker.Dispose()
            If _refillPending Then
                _refillPending = False
                ComboBoxGroup_SelectedIndexChanged(Me.ComboBoxGroup, EventArgs.Empty)
            End If

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Log.General.WriteError("Error filling directory listview - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' DoWork handler, run on the worker thread with the group name as its argument. The provider's
    ''' group is read from CallProvider and any other name from the database, limited to 10 rows
    ''' under Lite. More than 100 entries show the populating label through Invoke. A fresh
    ''' dictionary sized to the row count is filled through AddDirectoryEntry, and DirectoryFilledUI
    ''' lists it.
    ''' </summary>
    Public Sub RefillDirectory(ByVal sender As System.Object, ByVal e As DoWorkEventArgs)
        Try
            If e.Argument.ToString = Me.CallProvider.CallProviderDirectoryName Then
                Dim providerDirectoryEntries As List(Of CallProviderAddressBookEntry) = Me.CallProvider.CallProviderDirectoryEntries

                If providerDirectoryEntries.Count > 100 Then
                    Me.Invoke(New MethodInvoker(AddressOf ShowPopulatingLabel))
                End If
                _DirectoryEntries = New Dictionary(Of Guid, ListViewItemDirectory)(providerDirectoryEntries.Count)

                For Each directoryEntry As CallProviderAddressBookEntry In providerDirectoryEntries
                    AddDirectoryEntry(directoryEntry)
                Next
            Else
                Using directoryEntries As DataTable = Data.Directory.GetDirectory(e.Argument.ToString, IIf(Licensing.Lite, 10, Int32.MaxValue)) 'True to limit results by Lite license
                    If directoryEntries.Rows.Count > 100 Then
                        Me.Invoke(New MethodInvoker(AddressOf ShowPopulatingLabel))
                    End If
                    _DirectoryEntries = New Dictionary(Of Guid, ListViewItemDirectory)(directoryEntries.Rows.Count)

                    For Each directoryEntry As DataRow In directoryEntries.Rows
                        AddDirectoryEntry(directoryEntry)
                    Next
                End Using
            End If
        Catch exSQL As SqlException
            SplashScreen.HideSplash()
            Log.General.WriteError("FillDirectory database issue - {0}", exSQL.ToString)
            BBMessageBox.Show(exSQL.Message, My.Resources.DirectoryFillingErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            SplashScreen.HideSplash()
            Log.General.WriteError("FillDirectory - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the context menu on a right click, or on a left click inside the first (state image)
    ''' column, but only when exactly one row is selected.
    ''' </summary>
    Private Sub ListViewDirectory_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewDirectory.MouseClick
        If Me.ListViewDirectory.SelectedItems.Count = 1 Then
            Dim li As ListViewItemDirectory = CType(Me.ListViewDirectory.SelectedItems(0), ListViewItemDirectory)
            If e.Button = Windows.Forms.MouseButtons.Right OrElse e.Location.X < Me.ListViewDirectory.Columns(0).Width Then
                Me.ContextMenuStripCallLog.Show(Me.ListViewDirectory, e.Location)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Declared WithEvents, so assigning CallProvider also moves the DirectoryRefreshed and
    ''' DirectoryEntry handlers below to the new provider. Most actions here dereference it, so it
    ''' must be set before the form is used.
    ''' </summary>
    Private WithEvents _CallProvider As CallProvider
    Public Property CallProvider() As CallProvider
        Get
            Return _CallProvider
        End Get
        Set(ByVal value As CallProvider)
            _CallProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Raises DialSelected only when a single row is selected, passing the menu item as sender.
    ''' </summary>
    Private Sub DialToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DialToolStripMenuItem.Click
        If Me.ListViewDirectory.SelectedItems.Count = 1 Then
            Dim li As ListViewItemDirectory = CType(Me.ListViewDirectory.SelectedItems(0), ListViewItemDirectory)
            RaiseEvent DialSelected(sender, EventArgs.Empty)
        End If
    End Sub

    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click
        If Me.ListViewDirectory.SelectedItems.Count = 1 Then
            Dim li As ListViewItemDirectory = CType(Me.ListViewDirectory.SelectedItems(0), ListViewItemDirectory)
            EditEntry(li)
        End If
    End Sub

    ''' <summary>
    ''' Cancels the menu unless exactly one row is selected. Dial is disabled when that entry has no
    ''' number.
    ''' </summary>
    Private Sub ContextMenuStripCallLog_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripCallLog.Opening
        If Me.ListViewDirectory.SelectedItems.Count = 1 Then
            Me.DialToolStripMenuItem.Enabled = Not String.IsNullOrEmpty(Me.SelectedEntry.Number)
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub ButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
        ' Lite mode caps the shown list at 10 entries, matching the 10-row limit in
        ' RefillDirectory.
        If Not Licensing.Lite OrElse Me.ListViewDirectory.Items.Count < 10 Then
            CreateEntry("", "", "")
        Else
            BBMessageBox.Show(My.Resources.DirectoryLimitReached, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' True when the space-free number is not yet in the loaded group, or when the user answers Yes
    ''' to the duplicate prompt. The check covers only entries loaded for the shown group.
    ''' </summary>
    Protected Friend Function AcceptDuplicate(ByVal number As String) As Boolean
        Dim num As String = number.Replace(" ", String.Empty).Trim
        Return (Not _UniqueDirectoryNumbers.Contains(num)) OrElse (BBMessageBox.Show(String.Format("At least one duplicate entry exists for phone number {0}, proceed with add?", num), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes)
    End Function

    Public Sub CreateEntry(ByVal name As String, ByVal location As String, ByVal number As String)
        ' A number passed in is checked here. With an empty number the dialog is told to do the
        ' check itself (DoDuplicateCheck) and given this form as CallingForm.
        If Not String.IsNullOrEmpty(number) AndAlso Not Me.AcceptDuplicate(number) Then Exit Sub

        Using FormAdd As New DialogDirectory(_CallProvider)
            FormAdd.DoDuplicateCheck = number = String.Empty
            FormAdd.CallingForm = Me
            FormAdd.TextBoxNumber.Text = number
            FormAdd.TextBoxName.Text = name
            FormAdd.TextBoxLocation.Text = location
            FormAdd.TextBoxNotes.Text = ""
            FormAdd.ComboBoxGroup.Text = Me.ComboBoxGroup.Text
            ' A save to the provider's group goes to the call provider. Any other group becomes a
            ' database record; if it is the shown group, the new row is appended, selected and
            ' sorted in place, and otherwise Clear switches the view to the target group. Either
            ' way the change is broadcast with this client's Guid, which
            ' _CallProvider_DirectoryEntry uses to ignore its own broadcasts.
            If FormAdd.ShowDialog = DialogResult.OK Then
                Dim newGuid As Guid
                If FormAdd.ComboBoxGroup.Text = _CallProvider.CallProviderDirectoryName Then
                    Dim entry As New CallProviderAddressBookEntry(0, FormAdd.TextBoxName.Text, FormAdd.TextBoxNumber.Text, FormAdd.ComboCallProviderType.Text)
                    _CallProvider.AddCallProviderDirectoryEntry(entry)
                    _CallProvider.DirectoryEntryChanged(New DirectoryEntryEventArgs(newGuid, Globals.ClientGuid, DirectoryEntryEventArgs.Change.added, DirectoryEntryEventArgs.DirectoryType.CallProvider))
                Else
                    newGuid = Data.Directory.CreateDirectoryRecord(FormAdd.TextBoxNumber.Text, FormAdd.TextBoxName.Text, FormAdd.TextBoxLocation.Text, FormAdd.TextBoxNotes.Text, FormAdd.DirectoryGroup)
                    If String.Equals(FormAdd.DirectoryGroup, Me.ComboBoxGroup.Text, StringComparison.CurrentCultureIgnoreCase) Then
                        Me.ListViewDirectory.SelectedIndices.Clear()
                        Dim newLi As ListViewItemDirectory = AddDirectoryEntry(Data.Directory.GetDirectoryRecord(newGuid))
                        Me.ListViewDirectory.Items.Add(newLi)
                        newLi.Selected = True
                        Me.ListViewDirectory.Sort()
                    Else
                        Clear(FormAdd.DirectoryGroup)
                    End If
                    _CallProvider.DirectoryEntryChanged(New DirectoryEntryEventArgs(newGuid, Globals.ClientGuid, DirectoryEntryEventArgs.Change.added, DirectoryEntryEventArgs.DirectoryType.Database))
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Edits an entry according to where it came from. Database entries are re-read from the
    ''' database, so the dialog shows the stored values with DBNull location and notes as empty
    ''' text. Provider entries use the CallProviderAddressBookEntry kept in the item's Tag, with
    ''' location and notes disabled. After OK, the item refreshes in place if it stays in the shown
    ''' group; otherwise Clear switches to its new group. The change is then broadcast.
    ''' </summary>
    Private Sub EditEntry(ByVal li As ListViewItemDirectory)
        Using FormAdd As New DialogDirectory(_CallProvider)
            If li.EntrySource = ListViewItemDirectory.EntryType.Database Then
                Dim dr As DataRow = Data.Directory.GetDirectoryRecord(li.EntryGuid)
                FormAdd.TextBoxNumber.Text = CType(dr.Item("number"), String)
                FormAdd.TextBoxName.Text = CType(dr.Item("name"), String)
                FormAdd.TextBoxLocation.Text = CType(IIf(IsDBNull(dr.Item("location")), "", dr.Item("location")), String)
                FormAdd.TextBoxNotes.Text = CType(IIf(IsDBNull(dr.Item("notes")), "", dr.Item("notes")), String)
                FormAdd.ComboBoxGroup.Text = CType(dr.Item("directorygroup"), String)
                FormAdd.ComboCallProviderType.Visible = False

                If FormAdd.ShowDialog = DialogResult.OK Then
                    Data.Directory.UpdateDirectoryRecord(li.EntryGuid, FormAdd.TextBoxNumber.Text, FormAdd.TextBoxName.Text, FormAdd.TextBoxLocation.Text, FormAdd.TextBoxNotes.Text, FormAdd.DirectoryGroup)
                    If String.Equals(FormAdd.DirectoryGroup, Me.ComboBoxGroup.Text, StringComparison.CurrentCultureIgnoreCase) Then
                        li.RefreshEntry(Data.Directory.GetDirectoryRecord(li.EntryGuid))
                        Me.ListViewDirectory.Sort()
                    Else
                        Clear(FormAdd.DirectoryGroup)
                    End If
                    _CallProvider.DirectoryEntryChanged(New DirectoryEntryEventArgs(li.EntryGuid, Globals.ClientGuid, DirectoryEntryEventArgs.Change.modified, DirectoryEntryEventArgs.DirectoryType.Database))
                End If
            Else
                Dim entry As CallProviderAddressBookEntry = CType(li.Tag, CallProviderAddressBookEntry)
                FormAdd.TextBoxNumber.Text = entry.Number
                FormAdd.TextBoxName.Text = entry.Name
                FormAdd.TextBoxLocation.Text = String.Empty
                FormAdd.TextBoxLocation.Enabled = False
                FormAdd.TextBoxNotes.Enabled = False

                FormAdd.ComboBoxGroup.Text = _CallProvider.CallProviderDirectoryName
                FormAdd.ComboCallProviderType.Text = entry.Level

                If FormAdd.ShowDialog = DialogResult.OK Then
                    ' The Tag's entry object itself is changed and then handed to the call
                    ' provider for saving.
                    entry.Number = FormAdd.TextBoxNumber.Text
                    entry.Name = FormAdd.TextBoxName.Text
                    entry.Level = FormAdd.ComboCallProviderType.Text
                    _CallProvider.UpdateCallProviderDirectoryEntry(entry)
                    If String.Equals(FormAdd.DirectoryGroup, Me.ComboBoxGroup.Text, StringComparison.CurrentCultureIgnoreCase) Then
                        li.RefreshEntry(entry)
                        Me.ListViewDirectory.Sort()
                    Else
                        Clear(FormAdd.DirectoryGroup)
                    End If
                    _CallProvider.DirectoryEntryChanged(New DirectoryEntryEventArgs(li.EntryGuid, Globals.ClientGuid, DirectoryEntryEventArgs.Change.modified, DirectoryEntryEventArgs.DirectoryType.CallProvider))
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The store to delete from is chosen by the shown group name, not by the item's EntrySource.
    ''' The item leaves the dictionary first; its number leaves the duplicate set only if no
    ''' remaining entry shares the space-free form. For example, with "555 1234" and "5551234" both
    ''' listed, deleting one keeps "5551234".
    ''' </summary>
    Private Sub DeleteEntry(ByVal li As ListViewItemDirectory)
        Dim dirType As DirectoryEntryEventArgs.DirectoryType
        If Me.ComboBoxGroup.Text = _CallProvider.CallProviderDirectoryName Then
            dirType = DirectoryEntryEventArgs.DirectoryType.CallProvider
            _CallProvider.DeleteCallProviderDirectoryEntry(li.CallProviderId)
        Else
            Data.Directory.DeleteDirectoryRecord(li.EntryGuid)
            dirType = DirectoryEntryEventArgs.DirectoryType.Database
        End If
        _DirectoryEntries.Remove(li.EntryGuid)
        Dim num As String = li.Number.Replace(" ", String.Empty).Trim
        Dim stillUsed As Boolean = False
        For Each other As ListViewItemDirectory In _DirectoryEntries.Values
            If other.Number.Replace(" ", String.Empty).Trim = num Then stillUsed = True
        Next
        If Not stillUsed Then _UniqueDirectoryNumbers.Remove(num)
        li.Remove()
        ' An emptied list triggers Clear(Nothing), which rebuilds the groups and falls back to
        ' "General", since an emptied group may no longer be listed.
        If Me.ListViewDirectory.Items.Count = 0 Then
            Clear(Nothing)
        End If
        ' Broadcast last, with the Guid read from the item after it was removed from the list.
        _CallProvider.DirectoryEntryChanged(New DirectoryEntryEventArgs(li.EntryGuid, Globals.ClientGuid, DirectoryEntryEventArgs.Change.removed, dirType))
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        If Me.ListViewDirectory.SelectedItems.Count = 1 Then
            If BBMessageBox.Show(My.Resources.DeleteSelected, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                DeleteEntry(CType(Me.ListViewDirectory.SelectedItems(0), ListViewItemDirectory))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the sorted column's header with a 10x10 up or down arrow centred vertically at the
    ''' left edge and the caption shifted 10 px right, trimmed with an ellipsis. For example, a 24
    ''' px high header puts the arrow at Y + 7. All other headers draw by default.
    ''' </summary>
    Private Sub ListViewDirectory_DrawColumnHeader(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles ListViewDirectory.DrawColumnHeader
        Dim comparer As ListViewItemComparer = TryCast(Me.ListViewDirectory.ListViewItemSorter, ListViewItemComparer)

        If Not comparer Is Nothing AndAlso comparer.Column = e.ColumnIndex Then
            e.DrawBackground()
            Dim r As Rectangle = New Rectangle(e.Bounds.X + 10, e.Bounds.Y, e.Bounds.Width - 10, e.Bounds.Height)
            Dim format As StringFormat = New StringFormat
            format.Trimming = StringTrimming.EllipsisCharacter
            format.FormatFlags = StringFormatFlags.NoWrap

            If comparer.Order = SortOrder.Ascending Then
                e.Graphics.DrawImage(My.Resources.arrow_up_blue, e.Bounds.X, e.Bounds.Y + CInt((e.Bounds.Height - 10) / 2), 10, 10)
                e.Graphics.DrawString(Me.ListViewDirectory.Columns(e.ColumnIndex).Text, Me.ListViewDirectory.Font, Brushes.Black, r, format)
            Else
                e.Graphics.DrawImage(My.Resources.arrow_down_blue, e.Bounds.X, e.Bounds.Y + CInt((e.Bounds.Height - 10) / 2), 10, 10)
                e.Graphics.DrawString(Me.ListViewDirectory.Columns(e.ColumnIndex).Text, Me.ListViewDirectory.Font, Brushes.Black, r, format)
            End If
            format.Dispose()
        Else
            e.DrawDefault = True
        End If
    End Sub

    Private Sub ListViewDirectory_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawListViewItemEventArgs) Handles ListViewDirectory.DrawItem
        e.DrawDefault = True
    End Sub

    Private Sub ListViewDirectory_DrawSubItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles ListViewDirectory.DrawSubItem
        e.DrawDefault = True
    End Sub

    Private Sub ListViewDirectory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewDirectory.SelectedIndexChanged
        ' Delete is enabled whenever anything is selected, but ButtonDelete_Click acts only on a
        ' single selection.
        ButtonDelete.Enabled = Me.ListViewDirectory.SelectedIndices.Count > 0
    End Sub

    ''' <summary>
    ''' The provider may raise this event off the UI thread, so the handling is marshalled when
    ''' needed.
    ''' </summary>
    Private Sub _CallProvider_CallProviderDirectoryRefreshed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _CallProvider.CallProviderDirectoryRefreshed
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf HandleCallProviderDirectoryChange))
        Else
            HandleCallProviderDirectoryChange()
        End If
    End Sub

    ''' <summary>
    ''' Reloads through Clear only when the provider's group is the one being shown.
    ''' </summary>
    Private Sub HandleCallProviderDirectoryChange()
        'Only refresh of call provider directory is selected
        If Me.ComboBoxGroup.Text = _CallProvider.CallProviderDirectoryName Then
            Me.Clear(Me.ComboBoxGroup.Text)
        End If
    End Sub

    ''' <summary>
    ''' Applies changes broadcast by other clients; broadcasts carrying this client's own Guid are
    ''' skipped. Only database entries are handled. Additions are filtered by group in
    ''' AddRemoteEntry, while modifications and removals apply only to Guids already loaded. The
    ''' record is read on the calling thread and then passed through Invoke.
    ''' </summary>
    Private Sub _CallProvider_DirectoryEntry(ByVal sender As Object, ByVal e As DirectoryEntryEventArgs) Handles _CallProvider.DirectoryEntry
        Try
            If e.SendingGuid <> Globals.ClientGuid Then
                Dim newEntry As ListViewItemDirectory
                Select Case e.EntryChange
                    Case DirectoryEntryEventArgs.Change.added
                        If e.Directory = DirectoryEntryEventArgs.DirectoryType.Database Then
                            ' Invoke runs AddRemoteEntry on the form's thread so the entry
                            ' dictionary and the list view are only changed there.
                            newEntry = Me.Invoke(New DirectoryEntryRowDelegate(AddressOf AddRemoteEntry), Data.Directory.GetDirectoryRecord(e.EntryGuid))

                        End If
                    Case DirectoryEntryEventArgs.Change.modified
                        If e.Directory = DirectoryEntryEventArgs.DirectoryType.Database AndAlso _DirectoryEntries.ContainsKey(e.EntryGuid) Then
                            newEntry = Me.Invoke(New DirectoryEntryRowDelegate(AddressOf Me.RefreshEntry), Data.Directory.GetDirectoryRecord(e.EntryGuid))
                        End If
                    Case DirectoryEntryEventArgs.Change.removed
                        If e.Directory = DirectoryEntryEventArgs.DirectoryType.Database AndAlso _DirectoryEntries.ContainsKey(e.EntryGuid) Then
                            Dim li As ListViewItemDirectory = Me.Invoke(New DirectoryEntryGuidDelegate(AddressOf Me.RemoveEntry), e.EntryGuid)

                        End If
                End Select
            End If
        Catch ex As KeyNotFoundException
            ' Logs the Guid from the event; a lookup of a Guid that is missing from the dictionary
            ' raises this exception.
            Log.General.WriteError("Key not found in dictionary - Key = {0}", e.EntryGuid)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called through Invoke for remote additions. It returns Nothing for rows of another group and
    ''' for rows AddDirectoryEntry rejects.
    ''' </summary>
    Private Function AddRemoteEntry(ByVal row As DataRow) As ListViewItemDirectory
        ' Entries saved to a group other than the shown one are not listed.
        If Not String.Equals(CType(row.Item("directoryGroup"), String), Me.ComboBoxGroup.Text, StringComparison.CurrentCultureIgnoreCase) Then Return Nothing
        Dim newEntry As ListViewItemDirectory = AddDirectoryEntry(row)
        If newEntry IsNot Nothing Then Me.ListViewDirectory.Items.Add(newEntry)
        Return newEntry
    End Function

    ''' <summary>
    ''' Finds the loaded item by the row's entryGuid and refreshes its display. It returns Nothing,
    ''' after logging, if the Guid is not loaded or the refresh fails.
    ''' </summary>
    Private Function RefreshEntry(ByVal row As DataRow) As ListViewItemDirectory
        Try
            Dim li As ListViewItemDirectory = Me._DirectoryEntries.Item(CType(row("entryGuid"), Guid))
            li.RefreshEntry(row)
            Return li
        Catch ex As Exception
            Log.General.WriteError("RefreshEntry - {0}", ex.ToString)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Removes the item from both the list view and the dictionary. Unknown Guids are ignored.
    ''' </summary>
    Private Sub RemoveEntry(ByVal entryGuid As Guid)
        Try
            Dim li As ListViewItemDirectory = Nothing
            If _DirectoryEntries.TryGetValue(entryGuid, li) Then
                li.Remove()
                _DirectoryEntries.Remove(entryGuid)
            End If
        Catch ex As Exception
            Log.General.WriteError("RemoveEntry - {0}", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Delegate type used with Invoke so a DataRow can be handed to AddRemoteEntry or RefreshEntry
    ''' on the form's thread, returning the affected item.
    ''' </summary>
    Private Delegate Function DirectoryEntryRowDelegate(ByVal directoryEntry As DataRow) As ListViewItemDirectory

    Private Delegate Function DirectoryEntryCallProviderDelegate(ByVal directoryEntry As CallProviderAddressBookEntry) As ListViewItemDirectory
    ''' <summary>
    ''' Delegate type used with Invoke to run RemoveEntry on the form's thread.
    ''' </summary>
    Private Delegate Sub DirectoryEntryGuidDelegate(ByVal entryGuid As Guid)
End Class
