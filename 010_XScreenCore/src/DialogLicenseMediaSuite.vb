' A Windows Forms dialog that gets a license for a machine identified by a unique id. It offers
' four routes: download the license from a licensing web service, submit a request with contact
' details, copy the id for a manual request, or import a license file. The constructor fixes the
' id and application type that the download and submit handlers later send. DownloadLicense runs
' from its button, or from the Load event when AutoDownload is set. Its outcome decides whether
' the details group is enabled for a request or the dialog closes with OK or Cancel, and both
' download and import write to Globals.LicenseFile.
Imports System.IO
Imports VelroTo.Common
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class DialogLicenseMediaSuite

  ''' <summary>
  ''' Chooses which pending-request message DownloadLicense shows and whether ButtonSubmit sends a
  ''' request; any type other than Solo or XScreen raises NotImplementedException in both.
  ''' </summary>
  Private _Type As ILicenseId.Type
  Private ReadOnly _UniqueId As String
  ''' <summary>
  ''' Read only in the Load handler, so it must be set before the dialog is shown to trigger an
  ''' automatic download.
  ''' </summary>
  Public AutoDownload As Boolean

  Public Sub New(ByVal uniqueId As String, ByVal GetUniqueId As ILicenseId.GetUniqueIdDelegate, ByVal applicationType As ILicenseId.Type)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Try

      ' A null or empty id falls back to the delegate; if either throws, the error is logged and
      ' shown but construction still finishes, leaving _UniqueId unset.
      If String.IsNullOrEmpty(uniqueId) Then
        _UniqueId = GetUniqueId.Invoke()
      Else
        _UniqueId = uniqueId
      End If
      TextBoxUniqueId.Text = _UniqueId
      _Type = applicationType

    Catch ex As Exception
      Log.General.WriteError(ex.ToString)
      BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub ButtonDownloadLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDownloadLicense.Click
    DownloadLicense()
  End Sub

  Private Sub DownloadLicense()

    ' Records progress for error reporting: 1 creating the client, 2 calling the service, 3
    ' handling an empty reply, 4 writing the file; a LicensingException thrown during the call
    ' reports stage 2.
    Dim stage As Integer = 0
    Dim pendingRequest As Boolean = False

    Cursor.Current = Cursors.WaitCursor

    Try

      stage = 1
      Dim sl As New SoloLicenseWebApi.SoloLicense
      sl.Timeout = 15000

      stage = 2
      Log.General.WriteLine("Checking license via web service @ {0}", sl.Url)
      ' The reply is either the license text, Nothing, or one of the markers REVOKED or EXPIRED;
      ' pendingRequest is read afterwards to separate a request already waiting from no request at
      ' all.
      Dim licencePpk As String = sl.RetrieveLicense_2(_UniqueId, pendingRequest)
      Cursor.Current = Cursors.Default

      If licencePpk Is Nothing Then

        stage = 3
        ' With a request already waiting only a warning is shown; otherwise the details group is
        ' enabled and download disabled so the user goes on to ButtonSubmit.
        If pendingRequest = True Then
          Select Case _Type
            Case ILicenseId.Type.Solo
              BBMessageBox.Show(My.Resources.LicensingPendingRequest, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Case ILicenseId.Type.XScreen
              BBMessageBox.Show(My.Resources.LicensingPendingRequestXScreen, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Case Else
              Throw New NotImplementedException
          End Select
        Else
          GroupBoxDetails.Enabled = True
          ButtonDownloadLicense.Enabled = False
          BBMessageBox.Show(My.Resources.LicensingEnterDetails, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

      ElseIf licencePpk = "REVOKED" Then

        ' The resource text has "Solo" replaced by the application title; a revoked or expired
        ' license closes the dialog with Cancel.
        BBMessageBox.Show(My.Resources.LicensingRevoked.Replace("Solo", Globals.ApplicationTitle).ToString, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

      ElseIf licencePpk = "EXPIRED" Then

        BBMessageBox.Show(My.Resources.LicensingExpired.Replace("Solo", Globals.ApplicationTitle).ToString, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

      Else

        stage = 4
        Try
          ' A failed write is only logged and reported; the dialog still logs the installation and
          ' closes with OK.
          My.Computer.FileSystem.WriteAllText(Globals.LicenseFile, licencePpk, False)
        Catch ex As Exception
          Log.General.WriteError(ex.ToString)
          BBMessageBox.Show(String.Format(My.Resources.LicensingFailedToWrite, Globals.LicenseFile), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Log.General.WriteLine(My.Resources.LicensingInstalled)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

      End If

    Catch ex As LicensingException
      Cursor.Current = Cursors.Default
      Log.General.WriteWarning(ex.Message)
      BBMessageBox.Show(String.Format(My.Resources.LicensingProblem, stage, ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    Catch ex As Exception
      ' Other failures are logged only at stage 2 or lower, and the message omits the stage
      ' number.
      If stage <= 2 Then Log.General.WriteWarning(ex.Message)
      Cursor.Current = Cursors.Default
      BBMessageBox.Show(My.Resources.LicensingProblem, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  Private Sub ButtonSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSubmit.Click

    Dim pattern As String = "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*"
    Dim regex As New Regex(pattern)
    Dim emailMatch As Match = regex.Match(TextBoxEmail.Text)
    If emailMatch.Success = False Then
      BBMessageBox.Show(My.Resources.LicensingValidEmailRequired, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    ElseIf TextBoxSite.Text.Length < 4 Then
      BBMessageBox.Show(My.Resources.LicensingNameMinimumLength, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    Else

      Try

        Dim sl As New SoloLicenseWebApi.SoloLicense
        sl.Timeout = 30000

        Log.General.WriteLine("Checking license via web service @ {0}", sl.Url)

        Cursor.Current = Cursors.WaitCursor

        ' For XScreen no request is sent and no confirmation shown, yet the dialog still closes
        ' with Cancel as on the Solo path.
        Select Case _Type
          Case ILicenseId.Type.Solo
            sl.RequestLicense4(_UniqueId, VelroTo.Common.NetworkAdapterInfo.GetFirstAdapterName, TextBoxEmail.Text, TextBoxSite.Text, TextBoxNotes.Text, Nothing, False)
            Cursor.Current = Cursors.Default
            BBMessageBox.Show(My.Resources.LicensingRequestSubmitted, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
          Case ILicenseId.Type.XScreen
          Case Else
            Throw New NotImplementedException
        End Select
        ' Cancel after a submitted request tells the caller that no license is installed yet.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

      Catch ex As Exception
        Cursor.Current = Cursors.Default
        BBMessageBox.Show(My.Resources.LicensingRequestSubmitProblem, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

    End If

  End Sub

  Private Sub ButtonManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonManual.Click

    Try

      ' The id is formatted into the resource text, copied to the clipboard and shown, so the user
      ' can send it by other means.
      Dim text As String = String.Format(My.Resources.LicensingSendToBionics, _UniqueId)

      Clipboard.Clear()
      Clipboard.SetText(text, TextDataFormat.Text)

      BBMessageBox.Show(text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

    Catch ex As Exception
      Cursor.Current = Cursors.Default
      BBMessageBox.Show(My.Resources.LicensingProblemGenerating, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
    Try

      Dim openFileDialog As New OpenFileDialog
      openFileDialog.Filter = "License|*" & Globals.LicenseExtension
      openFileDialog.DefaultExt = Globals.LicenseExtension.TrimStart("."c)
      openFileDialog.AddExtension = True

      If openFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso File.Exists(openFileDialog.FileName) Then

        Dim fileInfo As New FileInfo(openFileDialog.FileName)

        ' Choosing the installed file itself is rejected by a case-insensitive path comparison,
        ' since copying it onto itself would be pointless.
        If openFileDialog.FileName.ToUpper = Globals.LicenseFile.ToUpper Then
          BBMessageBox.Show(My.Resources.LicensingLicenseAlreadyInstalled, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf fileInfo.Extension.ToUpperInvariant = Globals.LicenseExtension Then
          File.Copy(openFileDialog.FileName, Globals.LicenseFile, True)
          Log.General.WriteLine(My.Resources.LicensingLicenseInstalled)
        Else
          BBMessageBox.Show(My.Resources.LicensingUnknownFile.Replace("solo", Globals.ApplicationTitle).ToString, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

      End If

    Catch ex As Exception
      Log.General.WriteLine(ex.Message, TraceLevel.Error)
      BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Sub DialogLicense_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    If AutoDownload Then DownloadLicense()
  End Sub

  Private Sub ButtonCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUniqueIdCopy.Click
    Clipboard.Clear()
    Clipboard.SetText(TextBoxUniqueId.Text, TextDataFormat.Text)
  End Sub

End Class
