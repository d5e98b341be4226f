' Lets the operator pick which tables and columns to export as CSV files, save and reload that
' choice, and run the export on a background worker. The constructor builds two lookups that must
' agree. ExportQueue maps each table name to a delegate that loads all of its rows.
' ExportTreeNodeDictionary maps tree node paths such as "Call" or "Call\SomeColumn" to nodes, and
' saved export files are keyed by those same paths. The export walks the checked table nodes,
' finds each queue item by node text, and writes the checked columns. ExportingQueueStatus passes
' status text from the worker thread to the progress handler.
Imports System.Collections.Generic
Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Text

Imports VelroTo.Common
Imports VelroTo.Common.Settings.IniFile
Public Class DialogExport
#Region "Private Ineer Class"

    ''' <summary>
    ''' Pairs a table with the delegate that fetches all of its rows; Data stays Nothing until Load
    ''' is called, which DoWork does once per exported table.
    ''' </summary>
    Private Class ExportQueueItem
        Public Sub New(ByVal f As String, ByVal t As String, ByVal delegateFunction As GetAllDelegate)
            Me.Filename = f
            Me.Tablename = t
            Me.GetAll = delegateFunction
        End Sub

        Private _Filename As String
        Public Property Filename() As String
            Get
                Return _Filename
            End Get
            Set(ByVal value As String)
                _Filename = value
            End Set
        End Property

        Private _Tablename As String
        Public Property Tablename() As String
            Get
                Return _Tablename
            End Get
            Set(ByVal value As String)
                _Tablename = value
            End Set
        End Property

        Private _Data As DataTable
        Public Property Data() As DataTable
            Get
                Return _Data
            End Get
            Set(ByVal value As DataTable)
                _Data = value
            End Set
        End Property

        Private _GetAll As GetAllDelegate
        Private Property GetAll() As GetAllDelegate
            Get
                Return _GetAll
            End Get
            Set(ByVal value As GetAllDelegate)
                _GetAll = value
            End Set
        End Property

        Public Sub Load()
            Me.Data = GetAll.Invoke()
        End Sub

        Public Delegate Function GetAllDelegate() As DataTable
    End Class

#End Region

    'Export queue items.
    Private Property ExportQueue() As Dictionary(Of String, ExportQueueItem)
    'The current status of exporting a queued item.
    Private Property ExportingQueueStatus() As String
    'A dictionary containing treenodes that need to be exported.
    Private Property ExportTreeNodeDictionary() As Dictionary(Of String, TreeNode)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'load the configured export folder.
        Me.lblExportFolder.Text = GetIniSetting(SettingsInifile, "export", "directory", "undefined")

        'Create a new export queue and populate it.
        Me.ExportQueue = New Dictionary(Of String, ExportQueueItem)
        ' Keys must equal the tree node texts added below ("CallRecording", not "Recording"),
        ' since DoWork looks items up by node text; Tablename is used only in status text.
        Me.ExportQueue.Add("Alert", New ExportQueueItem(Me.lblExportFolder.Text & "/alert.csv", "Alert", AddressOf Data.Alert.GetAll))
        Me.ExportQueue.Add("Call", New ExportQueueItem(Me.lblExportFolder.Text & "/call.csv", "Call", AddressOf Data.Call.GetAll))
        Me.ExportQueue.Add("CallRecording", New ExportQueueItem(Me.lblExportFolder.Text & "/callrecording.csv", "Recording", AddressOf Data.Recording.GetAll))
        Me.ExportQueue.Add("Directory", New ExportQueueItem(Me.lblExportFolder.Text & "/directory.csv", "Directory", AddressOf Data.Directory.GetAll))

        'populate the treeview which will allow the operator to configure what data will
        'be exported.

        Me.ExportTreeNodeDictionary = New Dictionary(Of String, TreeNode)

        'get all of the tables to export.
        Me.ExportTreeView.Nodes.Clear()
        ' Columns come from a one-row sample, so a table with no rows at that moment gets a node
        ' without column children.
        Me.ExportTreeView.Nodes.Add(Me.PopulateExportNode("Alert", Data.Alert.GetTop(1)))
        Me.ExportTreeView.Nodes.Add(Me.PopulateExportNode("Call", Data.Call.GetTop(1)))
        Me.ExportTreeView.Nodes.Add(Me.PopulateExportNode("CallRecording", Data.Recording.GetTop(1)))
        Me.ExportTreeView.Nodes.Add(Me.PopulateExportNode("Directory", Data.Directory.GetTop(1)))

        ' PopulateSavedExports reloads the list and sets the index to 0 again, leaving the
        ' placeholder selected and the load button disabled.
        Me.cboSavedExport.SelectedIndex = 0

        Me.PopulateSavedExports()

    End Sub

    Private Function PopulateExportNode(ByVal tableName As String, ByVal data As DataTable) As TreeNode
        Dim tn As New TreeNode(tableName)
        tn.Checked = True

        ' The key "Table\Column" matches TreeNode.FullPath under the default "\" separator, which
        ' lets SaveExport write FullPath and LoadExport look it up here; a repeated name throws
        ' ArgumentException.
        Me.ExportTreeNodeDictionary.Add(tn.Text, tn)

        Dim tn_child As TreeNode
        For Each columnName As String In Me.GetColumnNames(data)
            tn_child = New TreeNode(columnName)
            tn_child.Checked = True
            tn.Nodes.Add(tn_child)
            Me.ExportTreeNodeDictionary.Add(tn.Text & "\" & tn_child.Text, tn_child)
        Next

        Return tn
    End Function

    Private Sub PopulateSavedExports()

        Me.cboSavedExport.Items.Clear()
        ' Index 0 is a placeholder, so any index above 0 is a real saved export.
        Me.cboSavedExport.Items.Add("Select *.soloExport...")

        Dim dir As String = Log.CommonApplicationData
        Dim filepaths As String() = Directory.GetFiles(dir, "*.soloExport")

        Dim fi As FileInfo
        For Each filepath As String In filepaths
            fi = New FileInfo(filepath)
            ' The extension is stripped for display, and buttonExportLoad_Click appends
            ' ".soloExport" again to rebuild the path.
            Me.cboSavedExport.Items.Add(fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length))
        Next

        cboSavedExport.SelectedIndex = 0

    End Sub

    Private Function GetColumnNames(ByVal data As DataTable) As List(Of String)
        Dim columnname As New List(Of String)
        ' An empty table yields an empty list; Rows(0).Table.Columns is the table's own column
        ' collection.
        If data.Rows.Count > 0 Then
            For Each column As DataColumn In data.Rows(0).Table.Columns
                columnname.Add(column.ColumnName)
            Next
        End If
        Return columnname
    End Function

    Private Sub OnExportFolderChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblExportFolder.TextChanged
        ' Also fires when the constructor first sets the label, so the export button starts
        ' disabled while no folder is configured.
        Me.btnExport.Enabled = (Me.lblExportFolder.Text <> "undefined")
    End Sub

    Private Sub btnDirectoryChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirectoryChange.Click
        'show a dialog allowing the user to select the directory.
        Me.fbdExportDirectory.Description = "Select the directory that you want to export data to."
        Me.fbdExportDirectory.ShowNewFolderButton = True
        Me.fbdExportDirectory.RootFolder = Environment.SpecialFolder.MyComputer

        ' Opens the browser at the current folder, except when it still holds the "undefined"
        ' marker.
        If Me.lblExportFolder.Text <> "undefined" Then
            Me.fbdExportDirectory.SelectedPath = Me.lblExportFolder.Text
        End If

        Dim result As DialogResult = Me.fbdExportDirectory.ShowDialog()

        If result = Windows.Forms.DialogResult.OK Then
            Me.lblExportFolder.Text = Me.fbdExportDirectory.SelectedPath
            ' Persisting to the INI file means the next instance of this dialog starts from this
            ' folder.
            SaveIniSetting(SettingsInifile, "export", "directory", lblExportFolder.Text)
        End If

    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' Disabling the whole form stops a second RunWorkerAsync call while the worker is busy,
        ' and keeps the tree and checkbox fixed while DoWork reads them; RunWorkerCompleted
        ' enables it again.
        Me.Enabled = False
        Me.ExportBackgroundWorker.RunWorkerAsync()
    End Sub

    Private Sub ExportBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles ExportBackgroundWorker.DoWork

        'output data from the tables.
        For Each tableNode As TreeNode In Me.ExportTreeView.Nodes
            'check if the table is enabled for export.
            If tableNode.Checked Then

                ' The file name is the node text, e.g. "CallRecording.csv", and any existing file
                ' is overwritten. An exception here or in Load happens outside the Try, so it ends
                ' the whole worker rather than skipping one table.
                Dim o As New StreamWriter(Me.lblExportFolder.Text & "/" & tableNode.Text & ".csv", False)

                Dim eqi As ExportQueueItem = Me.ExportQueue.Item(tableNode.Text)
                eqi.Load()

                ' pComplete holds the last percentage reported for this table, so ReportProgress
                ' is only called when the rounded figure rises.
                Dim pComplete As Integer = 0
                Dim pDone As Long = 0
                Dim pTotal As Long = eqi.Data.Rows.Count

                Dim s As New StringBuilder
                Dim availableColumns As New List(Of String)
                'A temporary variable used to build strings for exporting.
                Dim s_temp As New System.Text.StringBuilder

                Try

                    ' Header and column selection happen inside the row loop, so a table with no
                    ' rows produces an empty file without a header line.
                    For Each row As DataRow In eqi.Data.Rows

                        'get column names for export.
                        If pDone = 0 Then
                            ' If the column node is checked but the table has a column missing
                            ' from the sample, Item(columnName) throws, which is caught below and
                            ' recorded as the result.
                            For Each columnNode As TreeNode In tableNode.Nodes
                                'check if the columnnode is checked.
                                If columnNode.Checked Then
                                    availableColumns.Add(columnNode.Text)
                                End If
                            Next

                            'output column headers.
                            If Me.chkOutputColumnHeaders.Checked Then
                                'create line for the headers.
                                For Each columnName As String In availableColumns
                                    If s_temp.Length > 0 Then
                                        s_temp.Append(",")
                                    End If
                                    s_temp.Append(columnName)
                                Next
                                o.WriteLine(s_temp.ToString)
                                ' A fresh builder is needed because the separator check looks at
                                ' its length; reusing it would prefix the first data field with a
                                ' comma.
                                s_temp = New System.Text.StringBuilder
                            End If
                        End If

                        'create a line of data for each column available.
                        For Each columnName As String In availableColumns
                            If s_temp.Length > 0 Then
                                s_temp.Append(",")
                            End If
                            ' DBNull values come out as empty fields, since their ToString is an
                            ' empty string. A value holding a comma, a quote or a line break is
                            ' quoted, with its quotes doubled.
                            Dim value As String = row.Item(columnName).ToString
                            If value.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then value = """" & value.Replace("""", """""") & """"
                            s_temp.Append(value)
                        Next
                        o.WriteLine(s_temp.ToString)
                        s_temp = New System.Text.StringBuilder

                        'update the status of the exporting item.
                        Me.ExportingQueueStatus = String.Format("Exporting [{0}] {1}% complete.", eqi.Tablename, pComplete)

                        pDone += 1
                        ' Example: with 3 rows, the first row gives CInt(33.33) = 33, which is
                        ' above 0 and gets reported; the third gives 100. pTotal cannot be 0 here
                        ' because the loop only runs when there are rows.
                        Dim p As Integer = CInt(pDone / pTotal * 100)
                        If p > pComplete Then
                            pComplete = CInt(pDone / pTotal * 100)
                            Me.ExportBackgroundWorker.ReportProgress(pComplete)
                        End If

                    Next

                Catch ex As Exception
                    ' A failing table stops its own rows but the loop moves on to the next table;
                    ' a later failure overwrites this message.
                    e.Result = ex.Message
                Finally
                    'close the current exporting stream.
                    o.Close()
                End Try

            End If
        Next

        'set the result of the background worker, unless a table failed
        If e.Result Is Nothing Then e.Result = "Export Complete"

    End Sub

    Private Sub ExportBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles ExportBackgroundWorker.ProgressChanged
        ' Runs on the UI thread, so the controls can be set here, unlike in DoWork.
        Me.ExportProgressBar.Value = e.ProgressPercentage
        Me.labelExportProgress.Text = Me.ExportingQueueStatus
    End Sub

    Private Sub ExportBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles ExportBackgroundWorker.RunWorkerCompleted
        ' A table that could not be opened or loaded ends the work with e.Error.
        Me.labelExportProgress.Text = If(e.Error IsNot Nothing, e.Error.Message, CStr(e.Result))
        ' The bar is filled even when the export failed; only the label shows the outcome.
        Me.ExportProgressBar.Value = 100
        Me.Enabled = True
    End Sub

    Private Sub ButtonExportSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExportSave.Click
        Dim d As New DialogExportSave
        If cboSavedExport.SelectedIndex > 0 Then
            ' Pre-filling the current saved name lets the operator save over it.
            d.txtTitle.Text = cboSavedExport.SelectedItem.ToString
        End If

        If d.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.SaveExport(d.Filename)
            ' The refresh adds the new file to the list and resets the selection to the
            ' placeholder.
            Me.PopulateSavedExports()
        End If

    End Sub

    ''' <summary>
    ''' Format: first line "true" or "false" for headers, then one "path,checked" line per node,
    ''' e.g. "Alert,true" followed by "Alert\SomeColumn,false".
    ''' </summary>
    Private Sub SaveExport(ByVal fileName As String)

        Dim sb As New System.Text.StringBuilder

        'first line is a bool indicating whether we want headers.
        sb.AppendLine(Me.chkOutputColumnHeaders.Checked.ToString.ToLower)

        'now write out each treenode and whether it is checked.
        For Each tn As TreeNode In Me.ExportTreeView.Nodes
            sb.AppendLine(tn.FullPath & "," & tn.Checked.ToString.ToLower)

            For Each tn_child As TreeNode In tn.Nodes
                sb.AppendLine(tn_child.FullPath & "," & tn_child.Checked.ToString.ToLower)
            Next
        Next

        'and write it all out to disk.
        Dim sw As New StreamWriter(fileName, False)
        sw.Write(sb.ToString)
        sw.Close()

    End Sub

    Private Sub LoadExport(ByVal fileName As String)

        Dim FIRSTLINE As Boolean = True

        Using sr As New StreamReader(fileName)
            Dim line As String
            Dim lineSplit As String()

            While sr.Peek <> -1
                If FIRSTLINE Then
                    ' Only the exact text "true" turns headers on; anything else turns them off.
                    Me.chkOutputColumnHeaders.Checked = (sr.ReadLine = "true")
                    FIRSTLINE = False
                Else
                    line = sr.ReadLine
                    lineSplit = line.Split(","c)
                    ' A path not present in the current tree throws KeyNotFoundException. Checking
                    ' a table node does not change its children, so each column line is applied on
                    ' its own.
                    Me.ExportTreeNodeDictionary.Item(lineSplit(0)).Checked = (lineSplit(1) = "true")
                End If
            End While
        End Using

    End Sub

    Private Sub buttonExportLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonExportLoad.Click
        ' Rebuilds the full path from the shown name, reversing the extension stripping in
        ' PopulateSavedExports.
        Dim filename As String = Log.CommonApplicationData & "\" & cboSavedExport.SelectedItem.ToString & ".soloExport"
        Me.LoadExport(filename)
    End Sub

    Private Sub cboSavedExport_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSavedExport.SelectedIndexChanged
        ' Loading is only allowed for a real entry, so the placeholder text is never turned into a
        ' file path.
        If cboSavedExport.SelectedIndex > 0 Then
            Me.buttonExportLoad.Enabled = True
        Else
            Me.buttonExportLoad.Enabled = False
        End If
    End Sub

End Class
