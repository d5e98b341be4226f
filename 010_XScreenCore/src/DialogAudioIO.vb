' Lists every configured device and music-on-hold slot with its audio input and output, and lets
' the user change the device count, edit a row, or pick a driver. The constructor sets up the ASIO
' driver picker. Load starts a background worker that fills wids and wods with input and output
' channels and sends progress text to the form. When the worker finishes, DevicesLoaded builds the
' grid with LoadDevices and sets the warning labels through CheckSettings. The form stays disabled
' until then, so no edit can use the channel lists before they exist.
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports PhoneBOX.Audio.AudioControl
Imports System.ComponentModel

Public Class DialogAudioIO
    ''' <summary>
    ''' Rows in device id order, cleared and refilled by each LoadDevices; a row's index plus one is
    ''' the id passed to the edit dialog.
    ''' </summary>
    Private ReadOnly deviceRows As New List(Of DataGridViewRow)
    Private ReadOnly mohRows As New List(Of DataGridViewRow)
    ''' <summary>
    ''' Set when an edit dialog returns OK or the device count changes; on a valid close it decides
    ''' OK versus Cancel.
    ''' </summary>
    Private itemsModified As Boolean
    ''' <summary>
    ''' Called with a 1-based id as a string ("1", "2", ...) to read a slot's parameters; passed on
    ''' unchanged to the edit dialog and CheckSettings.
    ''' </summary>
    Private ReadOnly _GetDeviceParameters As PhoneBOX.Audio.DeviceParameters.GetDeviceParameters
    Private ReadOnly _GetMohParameters As PhoneBOX.Audio.MohParameters.GetMohParameters
    Private ReadOnly deviceWorker As New BackgroundWorker
    ''' <summary>
    ''' Keyed by device name and filled on the worker thread by LoadChannels; they stay Nothing
    ''' until the worker has run.
    ''' </summary>
    Private wids As Dictionary(Of String, WaveInDeviceInfo)
    Private wods As Dictionary(Of String, WaveOutDeviceInfo)

    Sub New(ByVal getDeviceParameters As PhoneBOX.Audio.DeviceParameters.GetDeviceParameters, ByVal getMohParameters As PhoneBOX.Audio.MohParameters.GetMohParameters)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _GetDeviceParameters = getDeviceParameters
        _GetMohParameters = getMohParameters

        ' The ASIO picker and its buttons are shown only when the global audio control is
        ' AudioControlMediaSuite; for other types they are hidden.
        If TypeOf Globals.AudioControl Is PhoneBOX.Audio.MediaSuite.AudioControlMediaSuite Then
            Dim asio As String = IniFile.GetIniSetting(Globals.SettingsInifile, "audio", "AsioDriver", "")
            LabelAsio.Visible = True
            ComboBoxAsio.Visible = True
            ButtonChangeAsio.Visible = True
            ButtonAsioSettings.Visible = True
            ' The empty first entry stays selected, with the settings button disabled, when the
            ' saved driver is empty or matches no listed driver.
            ComboBoxAsio.Items.Add(String.Empty)
            ComboBoxAsio.SelectedIndex = 0
            ButtonAsioSettings.Enabled = False
            ' If driver enumeration fails, the error is logged and the combo keeps only the
            ' entries added before the failure.
            Try
                For Each driver As String In DirectCast(Globals.AudioControl, PhoneBOX.Audio.MediaSuite.AudioControlMediaSuite).AsioDrivers
                    ComboBoxAsio.Items.Add(driver)
                    ' The match ignores case; if several drivers match, the last one stays
                    ' selected.
                    If String.Equals(asio, driver, StringComparison.OrdinalIgnoreCase) Then
                        ComboBoxAsio.SelectedIndex = ComboBoxAsio.Items.Count - 1
                        ButtonAsioSettings.Enabled = True
                    End If
                Next
            Catch ex As Exception
                Log.General.WriteError(ex.ToString)
            End Try
        Else
            LabelAsio.Visible = False
            ComboBoxAsio.Visible = False
            ButtonChangeAsio.Visible = False
            ButtonAsioSettings.Visible = False
        End If
    End Sub

    Private Sub DialogAudioIO_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The reselect button appears only when the audio control type is Wave.
        ButtonReselectDevices.Visible = Globals.AudioControl.Type = AudioControlType.Wave
        deviceWorker.WorkerReportsProgress = True
        AddHandler deviceWorker.ProgressChanged, AddressOf WorkerProgress
        AddHandler deviceWorker.RunWorkerCompleted, AddressOf DevicesLoaded
        AddHandler deviceWorker.DoWork, AddressOf LoadChannels
        LabelLoadingAudio.Visible = True
        ' The form is disabled while the worker runs, so no Configure click can reach EditRow with
        ' wids or wods still unset.
        Me.Enabled = False
        deviceWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs after the worker ends; an enumeration exception arrives here as result.Error and closes
    ''' the dialog with Cancel instead of showing a grid.
    ''' </summary>
    Private Sub DevicesLoaded(ByVal sender As Object, ByVal result As AsyncCompletedEventArgs)
        Me.Enabled = True
        LabelLoadingAudio.Visible = False
        If result.Error IsNot Nothing Then
            Log.General.WriteError("DialogAudioIo.Load - {0}", result.Error.ToString)
            BBMessageBox.Show(My.Resources.AudioIOErrorListing, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = DialogResult.Cancel
            Close()
            Return
        End If
        LoadDevices()
        ShowErrorLabels()
    End Sub

    ''' <summary>
    ''' Handed to the audio control as a progress callback and called on the worker thread.
    ''' ReportProgress passes the text to WorkerProgress on the UI thread, and calls made after the
    ''' worker has finished are dropped.
    ''' </summary>
    Private Sub Progress(ByVal progress As String)
        If deviceWorker.IsBusy Then
            deviceWorker.ReportProgress(0, progress)
        End If
    End Sub

    Private Sub WorkerProgress(ByVal sender As Object, ByVal args As ProgressChangedEventArgs)
        LabelLoadingAudio.Text = args.UserState.ToString
    End Sub

    ''' <summary>
    ''' Runs on the worker thread; an exception thrown here ends up in DevicesLoaded as
    ''' result.Error.
    ''' </summary>
    Private Sub LoadChannels(ByVal sender As Object, ByVal args As DoWorkEventArgs)
        wids = Globals.AudioControl.GetWaveInDeviceChannels(AddressOf Progress)
        wods = Globals.AudioControl.GetWaveOutDeviceChannels(AddressOf Progress)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid, and both row lists, from the current parameters; it is called after
    ''' loading, after each accepted edit and after a change of device count.
    ''' </summary>
    Private Sub LoadDevices()
        DataGridViewIO.Rows.Clear()
        deviceRows.Clear()
        mohRows.Clear()
        ComboBoxTotalDevices.Items.Clear()
        ' The items run from 0 to MaxDevices, so each index equals its count, and the next lines
        ' rely on that to select Globals.Devices by index.
        For i = 0 To Licensing.MaxDevices
            ComboBoxTotalDevices.Items.Add(i)
        Next
        Dim totalDevices As Integer = Globals.Devices
        ComboBoxTotalDevices.SelectedIndex = totalDevices
        Try
            Dim totalMohs As Integer = Globals.MOHs
            For i = 1 To totalDevices
                Dim parms As PhoneBOX.Audio.DeviceParameters = _GetDeviceParameters.Invoke(CStr(i))
                Dim row As DataGridViewRow = DataGridViewIO.Rows(DataGridViewIO.Rows.Add)
                deviceRows.Add(row)

                ' &H40 plus the 1-based id gives a letter: device 1 is "Device A", device 2
                ' "Device B".
                row.Cells("ColumnDevice").Value = "Device " & ChrW(&H40 + i)
                row.Cells("ColumnEdit").Value = "Configure"

                If Not String.IsNullOrEmpty(parms.WaveIn) Then
                    Dim infoin As String
                    ' Input names starting with LIVEWIRE are shown as stream numbers without
                    ' adding one to the channel. Any name other than the two listed throws, and
                    ' the outer Catch then closes the dialog.
                    If parms.WaveIn.StartsWith("LIVEWIRE") Then
                        Select Case parms.WaveIn
                            Case "LIVEWIREFROM" : infoin = String.Format("Livewire from source (backfeed) stream {0}", parms.WaveInChannel)
                            Case "LIVEWIRETO" : infoin = String.Format("Livewire to source stream {0}", parms.WaveInChannel)
                            Case Else : Throw New NotImplementedException
                        End Select
                        row.Cells("ColumnInput").Value = infoin
                    Else
                        Dim wi As New WaveInDeviceInfo
                        ' An ASIO input found in wids shows its Details. Any other input shows its
                        ' name, with an "In - " prefix removed, and a 1-based channel: "In - Line"
                        ' on channel 0 becomes "Line (Channel 1)".
                        If parms.WaveIn.StartsWith("ASIO:") AndAlso wids.TryGetValue(parms.WaveIn, wi) Then
                            infoin = wi.Details
                            row.Cells("ColumnInput").Value = String.Format("{0}", infoin)
                        Else
                            If parms.WaveIn.StartsWith("In - ") Then
                                infoin = parms.WaveIn.Substring(5)
                            Else
                                infoin = parms.WaveIn
                            End If
                            row.Cells("ColumnInput").Value = String.Format("{0} (Channel {1})", infoin, parms.WaveInChannel + 1)
                        End If
                        ' A device name absent from wids, or a channel index at or above its
                        ' channel count, gets a "NOT FOUND - " prefix on the text already set.
                        If Not ChannelExists(wids, parms.WaveIn, parms.WaveInChannel) Then
                            row.Cells("ColumnInput").Value = "NOT FOUND - " & CStr(row.Cells("ColumnInput").Value)
                        End If
                    End If
                End If


                If Not String.IsNullOrEmpty(parms.WaveOut) Then
                    Dim infoout As String
                    ' Every output name starting with LIVEWIRE is shown as an output stream, with
                    ' no check of the rest of the name.
                    If parms.WaveOut.StartsWith("LIVEWIRE") Then
                        infoout = String.Format("Livewire output stream {0}", parms.WaveOutChannel)
                        row.Cells("ColumnOutput").Value = infoout
                    Else
                        Dim wo As New WaveOutDeviceInfo
                        If parms.WaveOut.StartsWith("ASIO:") AndAlso wods.TryGetValue(parms.WaveOut, wo) Then
                            infoout = wo.Details
                            row.Cells("ColumnOutput").Value = String.Format("{0}", infoout)
                        Else
                            ' "Out - " is six characters long, so Substring(6) keeps just the
                            ' device name.
                            If parms.WaveOut.StartsWith("Out - ") Then
                                infoout = parms.WaveOut.Substring(6)
                            Else
                                infoout = parms.WaveOut
                            End If
                            row.Cells("ColumnOutput").Value = String.Format("{0} (Channel {1})", infoout, parms.WaveOutChannel + 1)
                        End If
                        If Not ChannelExists(wods, parms.WaveOut, parms.WaveOutChannel) Then
                            row.Cells("ColumnOutput").Value = "NOT FOUND - " & CStr(row.Cells("ColumnOutput").Value)
                        End If
                    End If
                End If
            Next

            ' Music-on-hold rows follow all device rows and show only an input, so their output
            ' cell stays empty.
            For i = 1 To totalMohs
                Dim parms As PhoneBOX.Audio.MohParameters = _GetMohParameters.Invoke(CStr(i))
                Dim row As DataGridViewRow = DataGridViewIO.Rows(DataGridViewIO.Rows.Add)
                mohRows.Add(row)

                row.Cells("ColumnDevice").Value = "MOH " & i
                row.Cells("ColumnEdit").Value = "Configure"

                If Not String.IsNullOrEmpty(parms.WaveIn) Then
                    Dim infoin As String
                    If parms.WaveIn.StartsWith("LIVEWIRE") Then
                        Select Case parms.WaveIn
                            Case "LIVEWIREFROM" : infoin = String.Format("Livewire from source (backfeed) stream {0}", parms.WaveInChannel)
                            Case "LIVEWIRETO" : infoin = String.Format("Livewire to source stream {0}", parms.WaveInChannel)
                            Case Else : Throw New NotImplementedException
                        End Select
                        row.Cells("ColumnInput").Value = infoin
                    Else
                        Dim wi As New WaveInDeviceInfo
                        If parms.WaveIn.StartsWith("ASIO:") AndAlso wids.TryGetValue(parms.WaveIn, wi) Then
                            infoin = wi.Details
                            row.Cells("ColumnInput").Value = String.Format("{0}", infoin)
                        Else
                            If parms.WaveIn.StartsWith("In - ") Then
                                infoin = parms.WaveIn.Substring(5)
                            Else
                                infoin = parms.WaveIn
                            End If
                            ' Unlike the device rows above, this text comes from a resource format
                            ' string, which is given the name and the 1-based channel.
                            row.Cells("ColumnInput").Value = String.Format(My.Resources.AudioIOSoundcardName, infoin, parms.WaveInChannel + 1)
                        End If
                        If Not ChannelExists(wids, parms.WaveIn, parms.WaveInChannel) Then
                            row.Cells("ColumnInput").Value = "NOT FOUND - " & CStr(row.Cells("ColumnInput").Value)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Log.General.WriteError("DialogAudioIo.Load - {0}", ex.ToString)
            BBMessageBox.Show(My.Resources.AudioIOErrorListing, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = DialogResult.Cancel
            Close()
        End Try
    End Sub

    Private Sub DataGridViewIO_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles DataGridViewIO.CellMouseClick
        Try
            If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 Then
                ' Column -1 is the row header and row -1 the column header. The row and column
                ' acted on come from the first selected cell, not from e.
                Dim row As DataGridViewRow = DataGridViewIO.Rows(DataGridViewIO.SelectedCells(0).RowIndex)
                If DataGridViewIO.Columns(DataGridViewIO.SelectedCells(0).ColumnIndex).Name = "ColumnEdit" Then EditRow(row)
            End If
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The list that holds the row decides the kind and the id: a row in mohRows opens the edit
    ''' dialog for a music-on-hold slot (flag True), any other row for a device. On OK the grid is
    ''' rebuilt, so the row references used here go stale.
    ''' </summary>
    Private Sub EditRow(ByVal currentRow As DataGridViewRow)
        If mohRows.Contains(currentRow) Then
            Dim devDialog As New DialogAudioIOEdit(CStr(mohRows.IndexOf(currentRow) + 1), True, _GetDeviceParameters, _GetMohParameters, wids, wods)
            If devDialog.ShowDialog() = DialogResult.OK Then
                itemsModified = True
                LoadDevices()
                ShowErrorLabels()
            End If
        Else
            Dim devDialog As New DialogAudioIOEdit(CStr(deviceRows.IndexOf(currentRow) + 1), False, _GetDeviceParameters, _GetMohParameters, wids, wods)
            If devDialog.ShowDialog() = DialogResult.OK Then
                itemsModified = True
                LoadDevices()
                ShowErrorLabels()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Three separate warnings: settings missing when CheckSettings returns False, duplicates from
    ''' its flag, and devices missing from the inverse of its devicesExist flag.
    ''' </summary>
    Private Sub ShowErrorLabels()
        Dim dups, devs As Boolean
        LabelSettingsMissing.Visible = Not CheckSettings(wids, wods, _GetDeviceParameters, _GetMohParameters, dups, devs)
        LabelDuplicates.Visible = dups
        LabelDevicesMissing.Visible = Not devs
    End Sub

    ''' <summary>
    ''' LIVEWIRE names always count as present. Otherwise the device name must match a key exactly
    ''' and the 0-based channel must be below Channels; with Channels = 2, channel 1 exists and
    ''' channel 2 does not.
    ''' </summary>
    Private Shared Function ChannelExists(ByVal devices As Dictionary(Of String, WaveInDeviceInfo), ByVal deviceName As String, ByVal channel As Integer) As Boolean
        If deviceName.StartsWith("LIVEWIRE") Then Return True
        For Each pair In devices
            If pair.Key = deviceName Then
                If pair.Value.Channels > channel Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The same test as the input overload, checked against the output device list.
    ''' </summary>
    Private Shared Function ChannelExists(ByVal devices As Dictionary(Of String, WaveOutDeviceInfo), ByVal deviceName As String, ByVal channel As Integer) As Boolean
        If deviceName.StartsWith("LIVEWIRE") Then Return True
        For Each pair In devices
            If pair.Key = deviceName Then
                If pair.Value.Channels > channel Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Shared and public, so it can check the settings without this dialog. The return value is
    ''' False if any slot lacks an input, or a device lacks an output. Through the ByRef flags it
    ''' reports missing channels and reuse of the same name and channel. The ElseIf chain records
    ''' only the first problem per slot, and only slots with no problem are added to the lists that
    ''' later slots are compared against.
    ''' </summary>
    Public Shared Function CheckSettings(ByVal wids As Dictionary(Of String, WaveInDeviceInfo), ByVal wods As Dictionary(Of String, WaveOutDeviceInfo), ByVal getDeviceParameters As PhoneBOX.Audio.DeviceParameters.GetDeviceParameters, ByVal getMohParameters As PhoneBOX.Audio.MohParameters.GetMohParameters, ByRef duplicates As Boolean, ByRef devicesExist As Boolean) As Boolean
        duplicates = False
        devicesExist = True
        Dim result As Boolean = True
        Dim devices As Integer = Globals.Devices
        Dim mohdevices As Integer = Globals.MOHs
        Dim waveinlist As New List(Of String)
        Dim waveoutlist As New List(Of String)
        For i = 1 To devices
            Dim parms As PhoneBOX.Audio.DeviceParameters = getDeviceParameters.Invoke(CStr(i))
            If String.IsNullOrEmpty(parms.WaveIn) Then
                result = False
            ElseIf String.IsNullOrEmpty(parms.WaveOut) Then
                result = False
            ElseIf Not ChannelExists(wids, parms.WaveIn, parms.WaveInChannel) Then
                devicesExist = False
            ElseIf Not ChannelExists(wods, parms.WaveOut, parms.WaveOutChannel) Then
                devicesExist = False
            ElseIf waveinlist.Contains(String.Format("{0} (Channel {1})", parms.WaveIn, parms.WaveInChannel + 1)) Then
                duplicates = True
            ElseIf waveoutlist.Contains(String.Format("{0} (Channel {1})", parms.WaveOut, parms.WaveOutChannel + 1)) Then
                duplicates = True
            Else

                waveinlist.Add(String.Format("{0} (Channel {1})", parms.WaveIn, parms.WaveInChannel + 1))
                waveoutlist.Add(String.Format("{0} (Channel {1})", parms.WaveOut, parms.WaveOutChannel + 1))
            End If
        Next
        ' waveinlist carries over from the device loop. A music-on-hold slot that uses the same
        ' name and channel as a device input, such as "Mic (Channel 1)" in both, sets duplicates.
        For i = 1 To mohdevices
            Dim parms As PhoneBOX.Audio.MohParameters = getMohParameters.Invoke(CStr(i))
            If String.IsNullOrEmpty(parms.WaveIn) Then
                result = False
            ElseIf Not ChannelExists(wids, parms.WaveIn, parms.WaveInChannel) Then
                devicesExist = False
            ElseIf waveinlist.Contains(String.Format("{0} (Channel {1})", parms.WaveIn, parms.WaveInChannel + 1)) Then
                duplicates = True
            Else
                waveinlist.Add(String.Format("{0} (Channel {1})", parms.WaveIn, parms.WaveInChannel + 1))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Grid data errors are logged at verbose level and suppressed, so the grid shows no default
    ''' error dialog.
    ''' </summary>
    Private Sub DataGridViewIO_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles DataGridViewIO.DataError
        Log.General.WriteVerbose("AudioIO Grid data error - row {0}, column {1} - {2}", e.RowIndex, e.ColumnIndex, e.Exception.ToString)
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Enter or Space on a single selected Configure cell opens the editor, the keyboard path to
    ''' EditRow.
    ''' </summary>
    Private Sub DataGridViewIO_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DataGridViewIO.KeyPress
        Try
            If DataGridViewIO.SelectedCells.Count = 1 Then
                Select Case e.KeyChar
                    Case ControlChars.Cr, " "c
                        Dim row As DataGridViewRow = DataGridViewIO.Rows(DataGridViewIO.SelectedCells(0).RowIndex)
                        If DataGridViewIO.Columns(DataGridViewIO.SelectedCells(0).ColumnIndex).Name = "ColumnEdit" Then EditRow(row)
                End Select
            End If
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only user-initiated closes are checked; the result then becomes OK when anything changed and
    ''' the settings are valid, and Cancel otherwise.
    ''' </summary>
    Private Sub DialogAudioIO_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then


            ' Only the missing-settings and duplicate warnings block a plain close; the
            ' devices-missing warning does not. Yes closes with Cancel, and No keeps the dialog
            ' open.
            If LabelSettingsMissing.Visible OrElse LabelDuplicates.Visible Then
                Select Case BBMessageBox.Show(My.Resources.AudioIOSettingsNotValid, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    Case DialogResult.Yes : DialogResult = DialogResult.Cancel
                    Case DialogResult.No : e.Cancel = True
                End Select
            Else
                If itemsModified Then
                    DialogResult = DialogResult.OK
                Else
                    DialogResult = DialogResult.Cancel
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the new count to the audio section of the settings file and rebuilds the grid. The
    ''' comparison keeps reselecting the current count from writing or marking anything modified.
    ''' </summary>
    Private Sub ComboBoxTotalDevices_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxTotalDevices.SelectedIndexChanged
        If CInt(ComboBoxTotalDevices.SelectedItem) <> Globals.Devices Then
            IniFile.SaveIniSetting(Globals.SettingsInifile, "audio", "devices", CStr(ComboBoxTotalDevices.SelectedItem))
            itemsModified = True
            LoadDevices()
            ShowErrorLabels()
        End If
    End Sub

    Private Sub ButtonDone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDone.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, so the caller receives Abort.
    ''' </summary>
    Private Sub ButtonReselectDevices_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonReselectDevices.Click
        Me.DialogResult = DialogResult.Abort
    End Sub

    ''' <summary>
    ''' The driver text is saved even when it is the empty entry, and the dialog closes with Retry.
    ''' </summary>
    Private Sub ButtonChangeAsio_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonChangeAsio.Click
        IniFile.SaveIniSetting(Globals.SettingsInifile, "audio", "AsioDriver", ComboBoxAsio.Text)
        Me.DialogResult = DialogResult.Retry
    End Sub

    Private Sub ButtonAsioSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAsioSettings.Click
        ' The driver's control panel opens only when the audio control holds a driver object;
        ' otherwise the click does nothing.
        If DirectCast(Globals.AudioControl, PhoneBOX.Audio.MediaSuite.AudioControlMediaSuite).AsioDriver IsNot Nothing Then
            DirectCast(Globals.AudioControl, PhoneBOX.Audio.MediaSuite.AudioControlMediaSuite).AsioDriver.ShowControlPanel()
        End If
    End Sub
End Class
