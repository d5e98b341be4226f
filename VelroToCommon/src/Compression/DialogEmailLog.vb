Namespace Compression

    ''' <summary>
    ''' Lists the files of a folder that match the masks and lets the user tick the ones to send.
    ''' An inclusive mask ticks every matching file; an exclusive mask ticks only the newest matching file.
    ''' </summary>
    Public Class DialogEmailLog
        Inherits Form

        Public Enum fileMaskSelectMode
            inclusive
            exclusive
        End Enum

        Public Class fileMask
            Public ReadOnly Pattern As String
            Public ReadOnly Mode As fileMaskSelectMode

            Public Sub New(pattern As String, mode As fileMaskSelectMode)
                Me.Pattern = pattern
                Me.Mode = mode
            End Sub
        End Class

        Private ReadOnly _list As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}

        Public Sub New(folder As String, masks() As fileMask)
            Text = "Send log files"
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            buttons.Controls.AddRange(New Control() {cancel, ok})
            Controls.Add(_list)
            Controls.Add(buttons)
            AcceptButton = ok
            CancelButton = cancel
            For Each mask As fileMask In masks
                Dim files = New DirectoryInfo(folder).GetFiles(mask.Pattern).OrderByDescending(Function(f) f.LastWriteTime).ToList()
                For i As Integer = 0 To files.Count - 1
                    _list.Items.Add(files(i).FullName, mask.Mode = fileMaskSelectMode.inclusive OrElse i = 0)
                Next
            Next
        End Sub

        Public ReadOnly Property SelectedFiles As String()
            Get
                Return _list.CheckedItems.Cast(Of String)().ToArray()
            End Get
        End Property
    End Class

    ''' <summary>Zips chosen log files for sending by e-mail.</summary>
    Public NotInheritable Class Zip
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Asks which files of the folder to send, zips them into the temp folder and opens a new e-mail to emailTo
        ''' that names the zip file to attach.
        ''' </summary>
        Public Shared Sub ShowEmailDialog(folder As String, masks() As DialogEmailLog.fileMask, emailTo As String)
            Dim files As String()
            Using dialog As New DialogEmailLog(folder, masks)
                If dialog.ShowDialog() <> DialogResult.OK Then Return
                files = dialog.SelectedFiles
            End Using
            Dim zipName As String = Path.Combine(Path.GetTempPath(), Application.ProductName & " logs " & DateTime.Now.ToString("yyyyMMdd-HHmmss") & ".zip")
            Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.Open(zipName, IO.Compression.ZipArchiveMode.Create)
                For Each file As String In files
                    ' the open log file is shared for writing, so it is copied rather than opened exclusively
                    Using source As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), target As Stream = archive.CreateEntry(Path.GetFileName(file)).Open()
                        source.CopyTo(target)
                    End Using
                Next
            End Using
            Process.Start(String.Format("mailto:{0}?subject={1}&body={2}", emailTo, Uri.EscapeDataString(Application.ProductName & " log files"), Uri.EscapeDataString("Please attach " & zipName)))
        End Sub
    End Class

End Namespace
