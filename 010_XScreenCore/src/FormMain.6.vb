' Part of the main form that handles startup hooks and one toolbar action. A command-line switch
' can replace the configured master address. Call-provider events about a buddy's lines and
' devices update the splash-screen progress and then show the form. The export button opens a
' modal dialog. Showing the form is queued onto the form's own thread with BeginInvoke rather than
' called directly from the event.
Imports System
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Imports PhoneBOX.Audio
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports VelroTo.VX
Imports VelroTo.SIP
Imports VelroTo
Imports System.Windows.Forms
Imports VelroTo.MasterData
Imports VelroTo.Sql

Partial Public MustInherit Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans every command-line argument, including the executable path at index 0, for a
    ''' case-insensitive /MASTER= prefix. The first match wins, and the passed-in address comes back
    ''' only when no argument matches.
    ''' </summary>
    Private Function CheckMasterIpOverride(ByVal masterIp As String) As String
        Const MASTER_OVERRIDE As String = "/MASTER="
        For Each arg As String In System.Environment.GetCommandLineArgs()
            If arg.ToUpperInvariant.StartsWith(MASTER_OVERRIDE) Then
                Return arg.ToUpperInvariant.Replace(MASTER_OVERRIDE, String.Empty).Trim
            End If
        Next
        Return masterIp
    End Function

#Region "Vx/Nx interface"
    Private Sub _CallProvider_BuddyLinesAndDevicesComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CallProvider.BuddyLinesAndDevicesComplete
        ' BeginInvoke posts ShowForm to the form's message loop and returns at once, so the
        ' raising thread is not blocked and the form is touched only on its own thread.
        Me.BeginInvoke(New MethodInvoker(AddressOf ShowForm))
    End Sub

    Private Sub _CallProvider_BuddyBuddyRequestingLinesAndDevices(ByVal sender As Object, ByVal e As EventArgs) Handles _CallProvider.BuddyRequestingLinesAndDevices
        ' The doubled ampersand is the Windows Forms escape for a literal ampersand in control
        ' text.
        SplashScreen.SetProgress("Requesting lines && devices from master")
    End Sub

#End Region


    Private Delegate Sub ChangeAcceptCallsModeDelegate(ByVal e As AcceptCallsChangedEventArgs)
    Private Delegate Sub DialFailedDelegate(ByVal message As String)
    Private Delegate Sub OnAnomalyDelegate(ByVal message As String)
    Private Delegate Sub OnRecordingAvailableClientDelegate(ByVal e As CallRecordingEventArgs)
    Private Delegate Sub OnRecordingAvailableDelegate(ByVal e As RecordingAvailableEventArgs)
    Private Delegate Sub LinesAddedDelegate(ByVal numLines As Integer)
    Private Delegate Sub ServerBuddyConnectedDelegate(ByVal buddy As CallProviderClientProxy, ByVal connected As Boolean)
    Private Delegate Sub OnCallRecordingDownloadedDelegate(ByVal ti As ToolStripDropDownItem, ByVal recordingGuid As Guid)


#Region "export"
    Private Sub ToolStripButtonExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonExport.Click
        ' Using disposes the dialog once the modal ShowDialog returns; the dialog result is not
        ' examined.
        Using dlg As New DialogExport

            dlg.ShowDialog()
        End Using

    End Sub

#End Region

    Private Sub LoadLayoutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub



End Class
