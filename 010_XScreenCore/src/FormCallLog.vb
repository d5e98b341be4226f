' Shows either one day's calls or the last few hours' calls in an owner-drawn list view, and keeps
' the list in step with a call provider. RefillPhonebook reads rows for the StartTime to EndTime
' window, through the selected CallLogFilter when one applies. It folds consecutive rows of one
' call into a single ListViewItemCallLog whose subitem 1 Tag holds that call's recordings, keyed
' by a display string, while _LogEntries maps each call Guid to its item. Provider events add or
' update single entries, edits made on items are sent back through Phonecall_PropertyChanged, and
' a purge timer drops items that leave the window. Clicking the recording subitem lists the
' recordings in a menu; choosing one opens the local .pcm file or, on a buddy client, asks the
' provider for it.
Imports PhoneBOX.Audio
Imports PhoneBOX.Audio.MediaDevices
Imports VelroTo.Common


Public Class FormCallLog
    ''' <summary>
    ''' Both events carry no call data, so listeners use SelectedEntry to find the chosen call.
    ''' </summary>
    Public Event DialSelected As EventHandler
    Public Event EditSelected As EventHandler

    ''' <summary>
    ''' These delegate types are used with Invoke and BeginInvoke to run list updates on the form's
    ''' UI thread when calls come from other threads.
    ''' </summary>
    Private Delegate Sub EnableCallLogRecordingDelegate(ByVal recordingGuid As Guid)
    Friend Delegate Sub ShowEditIconDelegate(ByVal e As PhoneBOX.Audio.RecordingAvailableEventArgs)
    Private Delegate Sub AddCallLogEntryDelegate(ByVal logEntry As DataRow, ByVal checkExpired As Boolean, ByVal callRecs As Dictionary(Of String, CallRecordingRecord))
    Private Delegate Sub AddCallLogEntryOldDelegate(ByVal logEntry As DataRow, ByVal checkExpired As Boolean)
    Private Delegate Sub CallLogEntryDelegate(ByVal sender As Object, ByVal e As CallLogEventArgs)

    ''' <summary>
    ''' WithEvents makes the Handles clause on _CallProvider_CallLogEntry follow whatever provider
    ''' is assigned through CallProvider. A provider must be assigned before items are edited or
    ''' recordings are requested.
    ''' </summary>
    Private WithEvents _CallProvider As CallProvider
    ''' <summary>
    ''' Maps DbCallGuid to the list item showing that call. Adds, purges and Clear keep it in step
    ''' with ListViewCallLog.Items, and adds check ContainsKey first, so each Guid maps to one item.
    ''' </summary>
    Private _LogEntries As New Dictionary(Of Guid, ListViewItemCallLog)
    ''' <summary>
    ''' Set only at the end of the constructor, so control events raised while the form is being
    ''' built don't start a database load in RefillPhonebook.
    ''' </summary>
    Private _Initialized As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ListViewCallLog.OwnerDraw = True

        ' The list starts sorted ascending on column 2. ColumnClick and DrawColumnHeader both read
        ' the column and order from the current comparer.
        Me.ListViewCallLog.ListViewItemSorter = New ListViewItemComparer(2, SortOrder.Ascending)
        ' Insertion order fixes the image indexes, and ListViewCallLog_MouseUp relies on index 4
        ' being the "audiodownloaded" image.
        Me.ImageListWarning.Images.Add("0", My.Resources.green24)
        Me.ImageListWarning.Images.Add("1", My.Resources.warning48)
        Me.ImageListWarning.Images.Add("2", My.Resources.forbidden)
        Me.ImageListWarning.Images.Add("prize", My.Resources.package)
        Me.ImageListWarning.Images.Add("audiodownloaded", My.Resources.oszillographsmall)
        Me.ImageListWarning.Images.Add("audionotdownloaded", My.Resources.oszillographsmallb_w)

        ' Clear also stops the purge timer. The timer stays stopped until a RefillPhonebook call
        ' completes without error.
        Me.Clear()

        ' Index 0 (Criteria) means "no filter": RefillPhonebook and RunFilter apply a filter only
        ' when SelectedIndex is above 0.
        Me.cboFilter.Items.Add(New CallLogFilter(CallLogFilterType.Criteria))
        Me.cboFilter.Items.Add(New CallLogFilter(CallLogFilterType.Location))
        Me.cboFilter.Items.Add(New CallLogFilter(CallLogFilterType.Name))
        Me.cboFilter.Items.Add(New CallLogFilter(CallLogFilterType.Number))
        Me.cboFilter.Items.Add(New CallLogFilter(CallLogFilterType.Point))

        ' This is set before SelectedIndex changes, because the change raises
        ' cboFilter_SelectedIndexChanged. RunFilter ignores index 0, so building the form loads no
        ' calls.
        Me._Initialized = True

        Me.cboFilter.SelectedIndex = 0
    End Sub

    Public Sub SetControlsForLicenseModel()
        ' Lite licences lose recent-calls mode and every filter control, and the recent-hours
        ' spinner is capped at 6.
        If Licensing.Lite Then
            Me.CheckBoxRecentCalls.Enabled = False
            Me.NumericUpDownRecentHours.Maximum = 6
            Me.txtFilter.Enabled = False
            Me.cboFilter.Enabled = False
            Me.btnClear.Enabled = False
            Me.btnSearch.Enabled = False
        End If
    End Sub
    Private Sub ListViewCallLog_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewCallLog.ColumnClick
        ' Column 0 never becomes a sort column, so clicking it keeps the current order.
        If e.Column = 0 Then
            Exit Sub
        End If

        ' A newly clicked column always starts ascending. Only a repeat click on the sorted column
        ' flips the order, so clicking column 3 twice gives ascending and then descending.
        Dim newOrder As SortOrder = Windows.Forms.SortOrder.Ascending
        Dim lvwColumnSorter As ListViewItemComparer = TryCast(Me.ListViewCallLog.ListViewItemSorter, ListViewItemComparer)

        ' Determine whether the column is the same as the last column clicked.
        If Not lvwColumnSorter Is Nothing AndAlso lvwColumnSorter.column = e.Column Then
            ' Reverse the current sort direction for this column.
            If lvwColumnSorter.order = Windows.Forms.SortOrder.Ascending Then
                newOrder = Windows.Forms.SortOrder.Descending
            Else
                newOrder = Windows.Forms.SortOrder.Ascending
            End If
        End If

        ' Perform the sort with these new sort options.
        Me.ListViewCallLog.ListViewItemSorter = New ListViewItemComparer(e.Column, newOrder)
        ' Assigning a new comparer re-sorts the items. Refresh repaints the headers so
        ' DrawColumnHeader moves the arrow to the new column.
        Me.ListViewCallLog.Refresh()
    End Sub

    Private Sub ListViewCallLog_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewCallLog.DoubleClick
        ' A double-click acts like the Edit menu item, but only when exactly one item is selected.
        If Me.ListViewCallLog.SelectedItems.Count = 1 Then
            RaiseEvent EditSelected(Me, EventArgs.Empty)
        End If
    End Sub

    Public ReadOnly Property SelectedEntry() As ListViewItemCallLog
        Get
            ' Returns Nothing unless exactly one item is selected. The cast holds because this
            ' form adds only ListViewItemCallLog items.
            If Me.ListViewCallLog.SelectedItems.Count = 1 Then
                Return CType(Me.ListViewCallLog.SelectedItems(0), ListViewItemCallLog)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns True as soon as any recording in the set has a "&lt;RecordingGuid&gt;.pcm" file in
    ''' Globals.AudioFolder. An empty dictionary gives False.
    ''' </summary>
    Private Function OneOfTheFilesExist(ByVal callRecs As Dictionary(Of String, CallRecordingRecord)) As Boolean
        Dim result As Boolean = False
        For Each cr As KeyValuePair(Of String, CallRecordingRecord) In callRecs
            If IO.File.Exists(IO.Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", cr.Value.RecordingGuid.ToString()))) Then
                result = True
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Works like AddCallLogEntry but shows no recording icon and sets no recording Tag.
    ''' </summary>
    Private Sub AddCallLogEntryOld(ByVal logEntry As DataRow, ByVal checkExpired As Boolean)
        Dim listItem As ListViewItemCallLog

        Try
            Dim pc As PhonecallRecord = New PhonecallRecord(logEntry)
            listItem = New ListViewItemCallLog(pc, AddressOf Me.Phonecall_PropertyChanged)
            Me.ListViewCallLog.Items.Add(listItem)
            If Not Me._LogEntries.ContainsKey(pc.DbCallGuid) Then
                Me._LogEntries.Add(pc.DbCallGuid, listItem)
            End If

            If checkExpired Then
                Dim entries(Me._LogEntries.Count - 1) As ListViewItemCallLog
                Me._LogEntries.Values.CopyTo(entries, 0)

                For Each e As ListViewItemCallLog In entries
                    If e.Phonecall.StartTime < Me.StartTime Then
                        Me.ListViewCallLog.Items.Remove(e)
                        Me._LogEntries.Remove(e.Phonecall.DbCallGuid)
                    End If
                Next
            End If
        Catch ex As Exception
            Log.General.WriteError("AddCallLogEntry - {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a list item from one call row and indexes it in _LogEntries. A non-empty callRecs is
    ''' stored on subitem 1's Tag, which MouseUp, ShowEditIcon and EnabledCallLogRecordingAsync read
    ''' back. Exceptions are logged and swallowed, so one bad row during a refill doesn't stop the
    ''' rows after it.
    ''' </summary>
    Private Sub AddCallLogEntry(ByVal logEntry As DataRow, ByVal checkExpired As Boolean, ByVal callRecs As Dictionary(Of String, CallRecordingRecord))
        Dim listItem As ListViewItemCallLog

        Try
            Dim pc As PhonecallRecord = New PhonecallRecord(logEntry)
            listItem = New ListViewItemCallLog(pc, AddressOf Me.Phonecall_PropertyChanged)
            ' The item must be added before the icon calls, because AddIconToSubitem addresses it
            ' by Index, which is only valid once it is in the list.
            Me.ListViewCallLog.Items.Add(listItem)

            If callRecs IsNot Nothing AndAlso callRecs.Count <> 0 Then
                ' In the XScreen flavour, a non-buddy client always shows the downloaded icon. A
                ' buddy client shows the downloaded icon only when a .pcm file is local, and the
                ' not-downloaded icon otherwise. Other flavours show an icon only when a file is
                ' local.
                If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                    Me.ListViewCallLog.AddIconToSubitem(listItem.Index, 1, IIf(Not Globals.IsBuddy, ImageListSmallIndex.AudioDownLoaded, IIf(OneOfTheFilesExist(callRecs), ImageListSmallIndex.AudioDownLoaded, ImageListSmallIndex.AudioNotDownLoaded)))
                Else
                    If OneOfTheFilesExist(callRecs) Then
                        Me.ListViewCallLog.AddIconToSubitem(listItem.Index, 1, ImageListSmallIndex.AudioDownLoaded)
                    End If
                End If
                Me.ListViewCallLog.Items(listItem.Index).SubItems(1).Tag = callRecs
            End If

            ' If the Guid is already indexed, the new item is still listed, but the index keeps
            ' pointing at the earlier item.
            If Not Me._LogEntries.ContainsKey(pc.DbCallGuid) Then
                Me._LogEntries.Add(pc.DbCallGuid, listItem)
            End If

            ' With checkExpired set, every indexed item that started before StartTime is removed;
            ' for example, with recent mode at 6 hours, a 7-hour-old call goes when a new call
            ' arrives. The values are first copied to an array, because removing from _LogEntries
            ' while enumerating its Values would throw.
            If checkExpired Then
                Dim entries(Me._LogEntries.Count - 1) As ListViewItemCallLog
                Me._LogEntries.Values.CopyTo(entries, 0)

                For Each e As ListViewItemCallLog In entries
                    If e.Phonecall.StartTime < Me.StartTime Then
                        Me.ListViewCallLog.Items.Remove(e)
                        Me._LogEntries.Remove(e.Phonecall.DbCallGuid)
                    End If
                Next
            End If
        Catch ex As Exception
            Log.General.WriteError("AddCallLogEntry - {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Finds each indexed item whose call Guid appears among e.TouchedCalls. It adds the new
    ''' recording to that item's recording dictionary, using the same "time (length) - name or
    ''' number, location" key form that RefillPhonebook uses, and sets the downloaded icon. Only
    ''' items present in _LogEntries are considered.
    ''' </summary>
    Friend Sub ShowEditIcon(ByVal e As RecordingAvailableEventArgs)
        Dim entries(Me._LogEntries.Count - 1) As ListViewItemCallLog
        Me._LogEntries.Values.CopyTo(entries, 0)

        For Each listItem As ListViewItemCallLog In entries
            For Each callguid As Guid In e.TouchedCalls.Values
                If listItem.Phonecall.DbCallGuid = callguid Then
                    Dim callRecs As Dictionary(Of String, CallRecordingRecord) = New Dictionary(Of String, CallRecordingRecord)()
                    ' The existing dictionary in the Tag is reused so earlier recordings stay
                    ' listed. The Tag is reassigned below for the case where a fresh dictionary
                    ' was created.
                    If Me.ListViewCallLog.Items(listItem.Index).SubItems(1).Tag IsNot Nothing Then
                        callRecs = CType(Me.ListViewCallLog.Items(listItem.Index).SubItems(1).Tag, Dictionary(Of String, CallRecordingRecord))
                    End If
                    Dim callRecordingRecord As CallRecordingRecord = New CallRecordingRecord(callguid, e.RecordingGuid, e.RecordingTime, CInt(e.RecordingLength.TotalSeconds), e.BitRate, e.SampleRate, e.Channels, True)
                    callRecs.Add(String.Format("{0:HH:mm:ss} ({1:0}s) - {2}, {3}", e.RecordingTime, e.RecordingLength.ToString(), IIf(String.IsNullOrEmpty(listItem.Phonecall.Name), listItem.Phonecall.Number, listItem.Phonecall.Name), listItem.Phonecall.Location), callRecordingRecord)
                    Me.ListViewCallLog.AddIconToSubitem(listItem.Index, 1, ImageListSmallIndex.AudioDownLoaded)
                    Me.ListViewCallLog.Items(listItem.Index).SubItems(1).Tag = callRecs
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sends an edit made on a list item to the provider, tagged with Globals.ClientGuid. Modified
    ''' events that carry this same Guid are skipped in _CallProvider_CallLogEntry.
    ''' </summary>
    Private Sub Phonecall_PropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs)
        Dim p As ListViewItemCallLog = CType(sender, ListViewItemCallLog)
        _CallProvider.CallLogEntryChanged(p.Phonecall.DbCallGuid, Globals.ClientGuid, e.PropertyName, e.PropertyValue)
    End Sub

    Public Sub Clear()
        ' Items, groups and the Guid index are cleared together so they stay in step. The purge
        ' timer stops here and is restarted only by RefillPhonebook.
        Me.TimerPurgeCallLog.Stop()
        Me.ListViewCallLog.Items.Clear()
        Me.ListViewCallLog.Groups.Clear()
        Me._LogEntries.Clear()
    End Sub

    Public Sub SelectLast()
        ' Selects and scrolls to the last item in the current sort order. Nothing happens on an
        ' empty list.
        If Me.ListViewCallLog.Items.Count > 0 Then
            Me.ListViewCallLog.SelectedItems.Clear()
            Me.ListViewCallLog.Items(Me.ListViewCallLog.Items.Count - 1).Selected = True
            Me.ListViewCallLog.Items(Me.ListViewCallLog.Items.Count - 1).EnsureVisible()
        End If
    End Sub

    Public Property SelectedDay() As DateTime
        Get
            ' Get strips the time of day. Set reloads unless recent-calls mode is on, because that
            ' mode ignores the day. A changed picker value also raises
            ' DateTimePickerDay_ValueChanged, which reloads as well.
            Return Me.DateTimePickerDay.Value.Date
        End Get
        Set(ByVal value As DateTime)
            Me.DateTimePickerDay.Value = value
            If Not Me.CheckBoxRecentCalls.Checked Then
                RefillPhonebook()
            End If
        End Set
    End Property

    Public Sub RefillPhonebook()
        ' Returns at once until the constructor has finished.
        If Not Me._Initialized Then
            Return
        End If

        Try
            Me.Clear()

            Dim calls As DataTable = Nothing

            ' A filter applies only when the filter type is above index 0 and the text is not
            ' blank. The untrimmed text is passed to the filter.
            If Me.cboFilter.SelectedIndex > 0 AndAlso Not String.IsNullOrEmpty(Me.txtFilter.Text.Trim()) Then
                Dim cf As CallLogFilter = CType(Me.cboFilter.SelectedItem, CallLogFilter)
                If cf IsNot Nothing Then
                    calls = cf.FilterDataProvider(Me.StartTime, Me.EndTime, Data.CoreDataProvider.DataGroup, Me.txtFilter.Text)
                End If
            Else
                calls = Core.Data.Call.GetCallLog(Me.StartTime, Me.EndTime, Data.CoreDataProvider.DataGroup)
            End If


            Dim logEntry As DataRow = Nothing
            Dim firstEntry As DataRow = Nothing
            Dim oldcallguid As Guid
            Dim callRecordings As Dictionary(Of String, CallRecordingRecord) = New Dictionary(Of String, CallRecordingRecord)()
            Dim callRecordingString As String = String.Empty
            Dim cr As CallRecordingRecord
            ' A list item is created only for the first row of each run of rows with the same
            ' CallGuid, once the run has ended, with all of the run's recordings. oldcallguid
            ' starts as Guid.Empty, so the first row always starts a run.
            For Each logEntry In calls.Rows
                ' For example, rows A, A, B, where A has two recordings, give two items. A is
                ' added with both recordings when B's row arrives, and B is added after the loop.
                If oldcallguid <> logEntry("CallGuid") Then
                    If firstEntry IsNot Nothing Then
                        AddCallLogEntry(firstEntry, False, callRecordings)
                    End If
                    callRecordings = New Dictionary(Of String, CallRecordingRecord)()
                    firstEntry = logEntry
                End If

                ' A row without a recording (DBNull RecordingGuid) still starts or continues a
                ' run, but adds nothing to the dictionary.
                If Not DBNull.Value.Equals(logEntry("RecordingGuid")) Then
                    cr = New CallRecordingRecord(logEntry("CallGuid"), logEntry("RecordingGuid"), logEntry("RecordingTime"), logEntry("RecordingLength"), logEntry("BitRate"), logEntry("SampleRate"), logEntry("Channels"), False)
                    callRecordingString = String.Format("{0:HH:mm:ss} ({1:0}s) - {2}, {3}", CDate(logEntry("RecordingTime")), logEntry("RecordingLength").ToString(), IIf(String.IsNullOrEmpty(logEntry("Name").ToString()), logEntry("Number").ToString(), logEntry("Name").ToString()), logEntry("Location").ToString())
                    ' The display string is the key, so recordings with the same time, length,
                    ' name or number and location keep only the first one.
                    If Not callRecordings.ContainsKey(callRecordingString) Then
                        callRecordings.Add(callRecordingString, cr)
                    End If
                End If

                oldcallguid = logEntry("CallGuid")
            Next
            ' The last run has no following row to close it, so it is flushed here. An empty
            ' result leaves firstEntry as Nothing, and nothing is added.
            If firstEntry IsNot Nothing Then
                AddCallLogEntry(firstEntry, False, callRecordings)
            End If

            Me.SelectLast()
            ' The purge timer restarts only after a load that completes without error; the catch
            ' paths leave it stopped by Clear.
            Me.TimerPurgeCallLog.Start()
        Catch ex As SqlClient.SqlException
            SplashScreen.HideSplash()
            If ex.ErrorCode = -2146232060 Then
                'connection error
                Log.General.WriteError("FillPhonebook - {0}", ex.Message)
                BBMessageBox.Show(My.Resources.CallLogFillingPhonebookSQLConnectionError, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Log.General.WriteError("FillPhonebook - {0}", ex.Message)
                BBMessageBox.Show(String.Format(My.Resources.CallLogFillingPhonebookError, ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            SplashScreen.HideSplash()
            Log.General.WriteError("FillPhonebook - {0}", ex.ToString())
        End Try
    End Sub

    Private Sub ListViewCallLog_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewCallLog.MouseClick
        If Me.ListViewCallLog.SelectedItems.Count = 1 Then
            Dim li As ListViewItemCallLog = CType(Me.ListViewCallLog.SelectedItems(0), ListViewItemCallLog)
            ' Opens the Dial/Edit menu on a right-click, or on a left click inside column 0. The
            ' menu items are re-added because MouseUp may have filled the same menu with recording
            ' entries.
            If e.Button = Windows.Forms.MouseButtons.Right OrElse e.Location.X < Me.ListViewCallLog.Columns(0).Width Then
                Me.ContextMenuStripCallLog.Items.Clear()
                Me.ContextMenuStripCallLog.Items.AddRange(New ToolStripItem() {Me.DialToolStripMenuItem, Me.EditToolStripMenuItem})
                Me.ContextMenuStripCallLog.Show(Me.ListViewCallLog, e.Location)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigning a provider moves the WithEvents handler to the new instance.
    ''' </summary>
    Public Property CallProvider() As CallProvider
        Get
            Return Me._CallProvider
        End Get
        Set(ByVal value As CallProvider)
            Me._CallProvider = value
        End Set
    End Property

    Public Sub _CallProvider_CallLogEntry(ByVal sender As Object, ByVal e As CallLogEventArgs) Handles _CallProvider.CallLogEntry
        ' Provider notifications may arrive off the UI thread, so any work that touches the list
        ' is marshalled before it runs.
        Try
            Select Case e.EntryChange
                ' Reads every row of the added call. Only a call starting strictly inside the
                ' current window is added, with its recordings grouped as in RefillPhonebook.
                ' checkExpired is on, so stale items are pruned at the same time.
                Case CallLogEventArgs.Change.added
                    Dim callRecordTable As DataTable = Data.Call.GetCallRecord(e.DbCallGuid)
                    Dim logEntry As DataRow = callRecordTable.Rows(0)

                    If logEntry IsNot Nothing Then
                        Dim callStartTime As DateTime = logEntry.Item("startTime")
                        ' Both bounds are exclusive. In day mode, a call at 23:59 on the chosen
                        ' day is added, but one at exactly 00:00 equals StartTime and is skipped.
                        If callStartTime > Me.StartTime AndAlso callStartTime < Me.EndTime Then
                            Dim callRecordings As Dictionary(Of String, CallRecordingRecord) = New Dictionary(Of String, CallRecordingRecord)()
                            Dim callRecordingString As String = String.Empty
                            Dim cr As CallRecordingRecord
                            ' Only the first row is tested for a recording; when it has one, every
                            ' row becomes a record.
                            If logEntry("RecordingGuid") IsNot DBNull.Value Then
                                For Each crRow As DataRow In callRecordTable.Rows
                                    cr = New CallRecordingRecord(crRow("CallGuid"), crRow("RecordingGuid"), crRow("RecordingTime"), crRow("RecordingLength"), crRow("BitRate"), crRow("SampleRate"), crRow("Channels"), False)
                                    callRecordingString = String.Format("{0:HH:mm:ss} ({1:0}s) - {2}, {3}", CType(crRow("RecordingTime"), DateTime), crRow("RecordingLength").ToString(), IIf(String.IsNullOrEmpty(crRow("Name").ToString()), crRow("Number").ToString(), crRow("Name").ToString()), crRow("Location").ToString())
                                    If Not callRecordings.ContainsKey(callRecordingString) Then callRecordings.Add(callRecordingString, cr)
                                Next
                            End If
                            ' BeginInvoke queues the add on the UI thread and doesn't wait for it.
                            If Me.InvokeRequired Then
                                Me.BeginInvoke(New AddCallLogEntryDelegate(AddressOf AddCallLogEntry), New Object() {logEntry, True, callRecordings})
                            Else
                                AddCallLogEntry(logEntry, True, callRecordings)
                            End If
                        End If
                    End If
                Case CallLogEventArgs.Change.modified
                    'simple modification changes are received here - they have to be transmitted to the view
                    If e.SendingGuid <> Globals.ClientGuid Then
                        If Me.InvokeRequired Then
                            Me.Invoke(New CallLogEntryDelegate(AddressOf _CallProvider_CallLogEntry), New Object() {sender, e})
                            Return
                        End If
                        Dim v As ListViewItemCallLog = Me._LogEntries(e.DbCallGuid)
                        If v IsNot Nothing Then
                            ' Hands the changed property name and value to the item's
                            ' UpdatePhoneCallProperty.
                            Me.Invoke(New ListViewItemCallLog.UpdatePhoneCallPropertyDelegate(AddressOf v.UpdatePhoneCallProperty), New Object() {e.PropertyName, e.PropertyValue})
                        End If
                    End If
                Case CallLogEventArgs.Change.removed
                    If e.SendingGuid <> Globals.ClientGuid Then
                    End If
            End Select
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    Private Sub CheckBoxRecentCalls_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxRecentCalls.CheckedChanged
        ' Recent mode enables the hours spinner and disables the day picker. The list then reloads
        ' because StartTime and EndTime change meaning.
        Me.NumericUpDownRecentHours.Enabled = Me.CheckBoxRecentCalls.Checked
        Me.DateTimePickerDay.Enabled = Not Me.CheckBoxRecentCalls.Checked
        Me.RefillPhonebook()
    End Sub

    Public ReadOnly Property StartTime() As DateTime
        Get
            If Me.CheckBoxRecentCalls.Checked Then
                ' Recent mode subtracts the spinner's hours from Now, so 6 hours at 14:30 gives
                ' 08:30. Day mode returns midnight of the picked day.
                Return Now.AddHours(-Me.NumericUpDownRecentHours.Value)
            End If
            Return Me.DateTimePickerDay.Value.Date
        End Get
    End Property

    Public ReadOnly Property EndTime() As DateTime
        Get
            If Me.CheckBoxRecentCalls.Checked Then
                ' In recent mode the end is Now, so the window moves with time. In day mode it is
                ' midnight of the next day.
                Return Now
            End If
            Return Me.DateTimePickerDay.Value.Date.AddDays(1)
        End Get
    End Property

    Private Sub DateTimePickerDay_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePickerDay.ValueChanged
        Me.RefillPhonebook()
    End Sub

    Private Sub DialToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DialToolStripMenuItem.Click
        ' Both menu handlers raise their event with the menu item as sender, and only when exactly
        ' one item is selected.
        If Me.ListViewCallLog.SelectedItems.Count = 1 Then
            Dim li As ListViewItemCallLog = CType(Me.ListViewCallLog.SelectedItems(0), ListViewItemCallLog)
            RaiseEvent DialSelected(sender, EventArgs.Empty)
        End If
    End Sub

    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click
        If Me.ListViewCallLog.SelectedItems.Count = 1 Then
            Dim li As ListViewItemCallLog = CType(Me.ListViewCallLog.SelectedItems(0), ListViewItemCallLog)
            RaiseEvent EditSelected(sender, EventArgs.Empty)
        End If
    End Sub

    Private Sub ContextMenuStripCallLog_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripCallLog.Opening
        ' Cancels the menu unless exactly one item is selected, and disables Dial when the call
        ' has no number. The recordings menu opened by MouseUp goes through this same check.
        If Me.ListViewCallLog.SelectedItems.Count = 1 Then
            Me.DialToolStripMenuItem.Enabled = Not String.IsNullOrEmpty(Me.SelectedEntry.Phonecall.Number)
        Else
            e.Cancel = True
        End If
    End Sub


    Private Sub ListViewCallLog_DrawColumnHeader(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles ListViewCallLog.DrawColumnHeader
        ' Draws the sorted column's header with a 10-pixel arrow at the left, centred vertically,
        ' and the text moved 10 pixels right on one line with ellipsis trimming. For example, a
        ' 24-pixel-high header puts the arrow at Y+7. Other headers use default drawing.
        Dim lvwColumnSorter As ListViewItemComparer = TryCast(Me.ListViewCallLog.ListViewItemSorter, ListViewItemComparer)
        If Not lvwColumnSorter Is Nothing AndAlso lvwColumnSorter.column = e.ColumnIndex Then
            e.DrawBackground()
            Dim col As Rectangle = New Rectangle(e.Bounds.X + 10, e.Bounds.Y, e.Bounds.Width - 10, e.Bounds.Height)
            Dim format As StringFormat = New StringFormat()
            format.Trimming = StringTrimming.EllipsisCharacter
            format.FormatFlags = StringFormatFlags.NoWrap


            If (lvwColumnSorter.order = Windows.Forms.SortOrder.Ascending) Then
                e.Graphics.DrawImage(My.Resources.arrow_up_blue, e.Bounds.X, e.Bounds.Y + CInt((e.Bounds.Height - 10) / 2), 10, 10)
                e.Graphics.DrawString(Me.ListViewCallLog.Columns(e.ColumnIndex).Text, Me.ListViewCallLog.Font, Brushes.Black, col, format)
            Else
                e.Graphics.DrawImage(My.Resources.arrow_down_blue, e.Bounds.X, e.Bounds.Y + CInt((e.Bounds.Height - 10) / 2), 10, 10)
                e.Graphics.DrawString(Me.ListViewCallLog.Columns(e.ColumnIndex).Text, Me.ListViewCallLog.Font, Brushes.Black, col, format)
            End If
        Else
            e.DrawDefault = True
        End If
    End Sub

    Private Sub ListViewCallLog_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewItemEventArgs) Handles ListViewCallLog.DrawItem
        ' OwnerDraw is on only for the custom headers; items and subitems use default drawing.
        e.DrawDefault = True
    End Sub

    Private Sub ListViewCallLog_DrawSubItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles ListViewCallLog.DrawSubItem
        e.DrawDefault = True
    End Sub

    Private Sub NumericUpDownRecentHours_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownRecentHours.ValueChanged
        Me.RefillPhonebook()
    End Sub

    ''' <summary>
    ''' Removes items whose start time is outside the current window on either side. In recent mode
    ''' the window slides, so older calls drop off as ticks pass.
    ''' </summary>
    Private Sub TimerPurgeCallLog_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPurgeCallLog.Tick

        Try
            Dim entries(Me.ListViewCallLog.Items.Count - 1) As ListViewItemCallLog

            ' Items are copied to an array first because removing from the collection while
            ' enumerating it would fail. DoEvents keeps the form responsive while a long list is
            ' scanned.
            Me.ListViewCallLog.Items.CopyTo(entries, 0)

            For Each li As ListViewItemCallLog In entries
                If li.Phonecall.StartTime < Me.StartTime OrElse li.Phonecall.StartTime > Me.EndTime Then
                    Me.ListViewCallLog.Items.Remove(li)
                    Me._LogEntries.Remove(li.Phonecall.DbCallGuid)
                End If

                Application.DoEvents()
            Next
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    Private Sub ListViewCallLog_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewCallLog.MouseUp

        ' Only a mouse-up on subitem 1 of the first selected item opens the recordings menu. Items
        ' with no recording Tag do nothing.
        If Me.ListViewCallLog.SelectedItems.Count > 0 AndAlso Me.ListViewCallLog.HitTest(e.Location).SubItem Is Me.ListViewCallLog.SelectedItems(0).SubItems(1) Then
            Dim listItem As ListViewItem = Me.ListViewCallLog.SelectedItems(0)
            Dim callRecordings As Dictionary(Of String, CallRecordingRecord) = CType(listItem.SubItems(1).Tag, Dictionary(Of String, CallRecordingRecord))

            If callRecordings Is Nothing Then
                Return
            End If

            Me.ContextMenuStripCallLog.Items.Clear()
            Dim menuItem As ToolStripMenuItem
            For Each cr As KeyValuePair(Of String, CallRecordingRecord) In callRecordings
                ' Each entry keeps its KeyValuePair in Tag for GetAudio, and shows image 4, the
                ' "audiodownloaded" image added in the constructor.
                menuItem = New ToolStripMenuItem(cr.Key, Me.ImageListWarning.Images(4), AddressOf GetAudio)
                menuItem.Tag = cr
                Me.ContextMenuStripCallLog.Items.Add(menuItem)
            Next

            Me.ContextMenuStripCallLog.Show(Me.ListViewCallLog, Me.ListViewCallLog.PointToClient(Cursor.Position))
        End If
    End Sub

    Private Sub GetAudio(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim cr As KeyValuePair(Of String, CallRecordingRecord) = CType(menuItem.Tag, KeyValuePair(Of String, CallRecordingRecord))
        Dim audioFn As String = IO.Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", cr.Value.RecordingGuid.ToString()))
        ' A local .pcm file is opened directly. Otherwise only a buddy client requests the audio,
        ' on a thread-pool thread so the UI doesn't wait; other clients do nothing.
        If IO.File.Exists(audioFn) Then
            Me.LaunchRecording(audioFn)
        Else
            If Globals.IsBuddy Then
                Threading.ThreadPool.QueueUserWorkItem(AddressOf DownloadRecording, cr.Value)
            End If
        End If
    End Sub

    Private Sub LaunchRecording(ByVal sFn As String)
        ' The editor opens a temporary copy, so the file in the audio folder is never edited.
        ' GetTempFileName creates an empty file, which is deleted before the copy, and the wait
        ' cursor is reset even if copying or editing throws.
        Me.UseWaitCursor = True
        Try
            Dim sTempFn As String = My.Computer.FileSystem.GetTempFileName()
            IO.File.Delete(sTempFn)
            IO.File.Copy(sFn, sTempFn, True)
            WaveEdit.EditWav(sTempFn, True)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    Private Sub DownloadRecording(ByVal state As Object)
        ' Runs on a thread-pool thread; state is the CallRecordingRecord that GetAudio queued.
        _CallProvider.RequestAudio(CType(state, CallRecordingRecord).RecordingGuid, CType(state, CallRecordingRecord).CallGuid)
    End Sub

    Friend Sub EnableCallLogRecording(ByVal recordingGuid As Guid)
        ' Callable from any thread: BeginInvoke queues the icon update on the UI thread and
        ' returns at once.
        BeginInvoke(New EnableCallLogRecordingDelegate(AddressOf EnabledCallLogRecordingAsync), New Object() {recordingGuid})
    End Sub

    Private Sub EnabledCallLogRecordingAsync(ByVal recordingGuid As Guid)
        ' Marks every item that holds the given recording with the downloaded icon. Exit For only
        ' stops scanning one item's recordings, so several items that share the recording are all
        ' marked.
        For Each lvitem As ListViewItem In ListViewCallLog.Items
            If lvitem.SubItems(1).Tag IsNot Nothing Then
                Dim callrecords As Dictionary(Of String, CallRecordingRecord) = CType(lvitem.SubItems(1).Tag, System.Collections.Generic.Dictionary(Of String, CallRecordingRecord))

                For Each cr As CallRecordingRecord In callrecords.Values

                    If cr.RecordingGuid = recordingGuid Then
                        ListViewCallLog.AddIconToSubitem(lvitem.Index, 1, ImageListSmallIndex.AudioDownLoaded)
                        Exit For
                    End If

                Next
            End If
        Next
    End Sub

    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        RunFilter()
    End Sub

    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Clearing resets the text and the filter type, then always reloads the unfiltered list.
        Me.txtFilter.Text = String.Empty
        Me.cboFilter.SelectedIndex = 0
        RefillPhonebook()
    End Sub

    Private Sub txtFilter_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFilter.KeyUp
        ' Enter runs the same search as the Search button.
        If e.KeyCode = Keys.Enter Then
            RunFilter()
        End If
    End Sub

    Private Sub cboFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFilter.SelectedIndexChanged
        RunFilter()
    End Sub

    Private Sub RunFilter()
        ' Searches only when the filter type is above index 0 and the text is not blank; otherwise
        ' the list is left as it is.
        If Me.cboFilter.SelectedIndex > 0 AndAlso Not String.IsNullOrEmpty(Me.txtFilter.Text.Trim()) Then
            RefillPhonebook()
        End If
    End Sub
End Class
