Namespace Compression

    ''' <summary>
    ''' Lists the files of a folder that match the masks and lets the user tick the ones to send, and asks
    ''' for the sender's and the recipient's e-mail addresses.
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
        Private ReadOnly _from As New TextBox With {.Name = "TextBoxFrom", .Dock = DockStyle.Fill}
        Private ReadOnly _to As New TextBox With {.Name = "TextBoxTo", .Dock = DockStyle.Fill}

        Public Sub New(folder As String, masks() As fileMask)
            Text = "Send log files"
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            buttons.Controls.AddRange(New Control() {cancel, ok})
            Dim addresses As New TableLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .ColumnCount = 2}
            addresses.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            addresses.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            addresses.Controls.AddRange(New Control() {New Label With {.Text = "From", .AutoSize = True}, _from, New Label With {.Text = "To", .AutoSize = True}, _to})
            Controls.Add(_list)
            Controls.Add(addresses)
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

        Public ReadOnly Property EmailFrom As String
            Get
                Return _from.Text
            End Get
        End Property

        Public ReadOnly Property EmailTo As String
            Get
                Return _to.Text
            End Get
        End Property
    End Class

    ''' <summary>Zips chosen log files and sends them by e-mail.</summary>
    Public NotInheritable Class Zip
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Asks which files of the folder to send and the addresses, zips the files and mails the zip as an
        ''' attachment through the SMTP server smtpServer (its default port, no login).
        ''' </summary>
        Public Shared Sub ShowEmailDialog(folder As String, masks() As DialogEmailLog.fileMask, smtpServer As String)
            Using dialog As New DialogEmailLog(folder, masks)
                If dialog.ShowDialog() <> DialogResult.OK Then Return
                Using zip As New MemoryStream(), message As New Net.Mail.MailMessage(dialog.EmailFrom, dialog.EmailTo, Application.ProductName & " log files", String.Join(Environment.NewLine, dialog.SelectedFiles)), smtp As New Net.Mail.SmtpClient(smtpServer)
                    Using archive As New IO.Compression.ZipArchive(zip, IO.Compression.ZipArchiveMode.Create, True)
                        For Each file As String In dialog.SelectedFiles
                            ' the open log file is shared for writing, so it is copied rather than opened exclusively
                            Using source As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), target As Stream = archive.CreateEntry(Path.GetFileName(file)).Open()
                                source.CopyTo(target)
                            End Using
                        Next
                    End Using
                    zip.Position = 0
                    message.Attachments.Add(New Net.Mail.Attachment(zip, Application.ProductName & " logs " & DateTime.Now.ToString("yyyyMMdd-HHmmss") & ".zip", "application/zip"))
                    smtp.Send(message)
                End Using
            End Using
        End Sub
    End Class

End Namespace
