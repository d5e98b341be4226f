' Abstract base main window that holds the remoting server and its data, the client data, a backup
' agent, a data-connection thread and closing, layout and master-IP state, and leaves remoting
' setup, device forms, licensing and local-call handling to subclasses. Disposal releases the
' designer's component container before the base form's own resources.
Imports System.Runtime.InteropServices
Imports WeifenLuo.WinFormsUI.Docking
Imports VelroTo.Common
Imports PhoneBOX.Audio
Imports VelroTo.VX
Imports VelroTo.SIP
Imports System.ComponentModel
Imports VelroTo.Net
Imports VelroTo.Sql
Imports System.Threading
Imports VelroTo.WebServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public MustInherit Class FormMain
    Inherits Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even when disposing the component container
        ' throws.
        Try
            ' Components are released only on an explicit Dispose call, not on finalization, and
            ' are skipped when the container was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


#Region "Fields"

    Private _BackupAgent As AccessBackupAgent

    Private _DataConnectionThread As System.Threading.Thread

    Private _Closing As Boolean

    Private _CurrentLayout As String
    Private _MasterIp As String

#End Region

#Region "Properties"

    Protected _Server As RemotingServer
    Protected _ServerData As RemotingServerData
    Private _ClientData As RemotingClientData

#Region "Member Variables"


#End Region

    Private _CancelReason As String

    ''' <summary>
    ''' These are the standard SetWindowPos flag values: 1 keeps the window's current size and 32
    ''' makes Windows redraw the frame. They can be combined with Or.
    ''' </summary>
    Private Const SWP_NOSIZE = 1
    Private Const SWP_FRAMECHANGED = 32

    ' ReSharper disable UnusedMember.Global
    ' ReSharper disable UnusedField.Global
    ' keep until they are migrated to the interface library
    Private Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

#End Region

#Region " Auxiliary Methods "

    ''' <summary>
    ''' Every member in this region is MustOverride, so a concrete form must implement all seven
    ''' before it can be created.
    ''' </summary>
    Protected MustOverride Sub InitRemotingServer(ByVal port As Integer)

    Protected MustOverride Function CreateRemotingClient(ByVal server As String, ByVal port As Integer) As RemotingClient

    Protected MustOverride Sub InitServerDevicesFailed()

    Protected MustOverride Function CreateFormDevices() As FormDevices

    Protected MustOverride Function GetLicenseId() As ILicenseId

    Protected MustOverride Sub CloseCallsOnLocalDevices()

    Protected MustOverride Function CallExistsOnLocalDevice() As Boolean

#End Region

End Class
