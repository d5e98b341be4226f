Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports VelroTo.Common

''' <summary>
''' XScreen's licence dialog, opened by FormMain.CheckLicense when there is no valid licence file.
''' It shows the hardware id a licence must be issued for, installs a licence file the user was
''' sent (closing with OK, so the check loads it) and sends a licence request to the licence web
''' service. ExitApp is set when the phone system could not be reached: no id can be made, and
''' LicenseId has already shown the connection settings and asked the application to exit.
''' </summary>
Public Class DialogLicenseXScreen
    Inherits Form

    Public ReadOnly ExitApp As Boolean
    Private ReadOnly _LicId As ILicenseId
    Private ReadOnly _UniqueId As String
    Private ReadOnly _TextBoxUniqueId As New TextBox With {.ReadOnly = True}
    Private ReadOnly _Email, _Site, _Dealer, _Country, _Notes As New TextBox

    Public Sub New(ByVal lastHardware As String, ByVal licId As ILicenseId, ByVal type As ILicenseId.Type)
        _LicId = licId
        ' Reading the provider MAC connects to the phone system; on failure LicenseId shows the
        ' connection settings and exits the application.
        If String.IsNullOrEmpty(licId.CallProviderMacAddress) Then
            ExitApp = True
            Return
        End If
        ' A mismatching licence reports the id it expected; otherwise this machine's id is made.
        _UniqueId = If(String.IsNullOrEmpty(lastHardware), licId.GetUniqueId(), lastHardware)
        _TextBoxUniqueId.Text = _UniqueId

        Text = Globals.ApplicationTitle & " licence"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(430, 290)
        Dim y As Integer = 12
        For Each row In New Object() {"Hardware id", _TextBoxUniqueId, "E-mail", _Email, "Site", _Site, "Dealer", _Dealer, "Country", _Country, "Notes", _Notes}
            If TypeOf row Is String Then
                Controls.Add(New Label With {.Text = CStr(row), .Location = New Point(12, y + 3), .AutoSize = True})
            Else
                Dim box = CType(row, TextBox)
                box.SetBounds(100, y, If(box Is _TextBoxUniqueId, 230, 318), If(box Is _Notes, 60, 23))
                box.Multiline = box Is _Notes
                Controls.Add(box)
                y += 30
            End If
        Next
        AddButton("Copy", New Point(338, 11), AddressOf CopyUniqueId)
        AddButton("Request licence", New Point(12, 250), AddressOf RequestLicense)
        AddButton("Load licence file...", New Point(140, 250), AddressOf LoadLicenseFile)
        CancelButton = AddButton("Cancel", New Point(338, 250), Nothing)
        CType(CancelButton, Button).DialogResult = DialogResult.Cancel
    End Sub

    Private Function AddButton(ByVal text As String, ByVal location As Point, ByVal click As EventHandler) As Button
        Dim button As New Button With {.Text = text, .Location = location, .AutoSize = True}
        If click IsNot Nothing Then AddHandler button.Click, click
        Controls.Add(button)
        Return button
    End Function

    Private Sub CopyUniqueId(ByVal sender As Object, ByVal e As EventArgs)
        Clipboard.Clear()
        Clipboard.SetText(_UniqueId, TextDataFormat.Text)
    End Sub

    Private Sub RequestLicense(ByVal sender As Object, ByVal e As EventArgs)
        If Not Regex.IsMatch(_Email.Text, "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*") Then
            BBMessageBox.Show(My.Resources.LicensingValidEmailRequired, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf _Site.Text.Length < 4 Then
            BBMessageBox.Show(My.Resources.LicensingNameMinimumLength, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Try
                Cursor.Current = Cursors.WaitCursor
                Dim sl As New SoloLicenseWebApi.SoloLicense
                sl.Timeout = 30000
                Log.General.WriteLine("Requesting license via web service @ {0}", sl.Url)
                sl.RequestLicenseXScreen2(_UniqueId, NetworkAdapterInfo.GetFirstAdapterName, _Email.Text, _Site.Text, _Dealer.Text, _Country.Text, _Notes.Text, Globals.CallProviderName, _LicId.GetProviderUniqueId, _LicId.GetLocalUniqueId)
                Cursor.Current = Cursors.Default
                BBMessageBox.Show(My.Resources.LicensingRequestSubmitted, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                Cursor.Current = Cursors.Default
                Log.General.WriteWarning(ex.Message)
                BBMessageBox.Show(My.Resources.LicensingRequestSubmitProblem, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>Copies the chosen file over Globals.LicenseFile and closes with OK.</summary>
    Private Sub LoadLicenseFile(ByVal sender As Object, ByVal e As EventArgs)
        Dim ext As String = Globals.LicenseExtension
        Using dialog As New OpenFileDialog With {.Filter = "License|*" & ext & ";*" & ext.ToLowerInvariant, .DefaultExt = ext.TrimStart("."c)}
            If dialog.ShowDialog(Me) <> DialogResult.OK OrElse Not File.Exists(dialog.FileName) Then Return
            Try
                If Not String.Equals(Path.GetFullPath(dialog.FileName), Path.GetFullPath(Globals.LicenseFile), StringComparison.OrdinalIgnoreCase) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(Globals.LicenseFile))
                    File.Copy(dialog.FileName, Globals.LicenseFile, True)
                End If
                Log.General.WriteLine(My.Resources.LicensingLicenseInstalled)
                DialogResult = DialogResult.OK
            Catch ex As Exception
                Log.General.WriteError(ex.ToString)
                BBMessageBox.Show(String.Format(My.Resources.LicensingFailedToWrite, Globals.LicenseFile), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

End Class
