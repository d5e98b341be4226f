' Licence identity for Nx hardware, keyed on the provider MAC alone. LicenseIdNx verifies the
' firmware through FirmwareCheckNx, then opens its own telnet session on port 24, logs in and
' reads the MAC from the reply to an ipmac command. LocalMacAddress only returns the inherited
' cache, and the provider and local ids are empty, so the licence id depends only on
' CallProviderMacAddress. LockedMaster is False. Any failure leads to the connection settings
' dialog.
Imports System.Net
Imports VelroTo.Common
Imports VelroTo.Net
Imports XScreen.Core

Public Class LicenseIdNx
    Inherits LicenseId
    Implements XScreen.Core.ILicenseId

#Region "SUB-TYPES"

    ''' <summary>
    ''' Get firmware check method
    ''' </summary>
    ''' <returns>Firmware check for Nx hardware</returns>
    Protected Overrides ReadOnly Property FirmwareCheckMethod() As IFirmwareCheck
        Get
            Return New FirmwareCheckNx
        End Get
    End Property

    ''' <summary>
    ''' Get Call provider hardware MAC address
    ''' </summary>
    ''' <returns>Call provider MAC address</returns>
    Protected Overrides ReadOnly Property CallProviderMacAddress() As String Implements Core.ILicenseId.CallProviderMacAddress
        Get
            ' An empty detection result is not cached, so later reads retry detection.
            If String.IsNullOrEmpty(_detectedCallProvMac) Then _detectedCallProvMac = GetCallProviderMacAddress()
            Return _detectedCallProvMac
        End Get
    End Property

    Public ReadOnly Property LocalMacAddress() As String Implements Core.ILicenseId.LocalMacAddress
        Get
            ' Returns the inherited cache as it is; unlike LicenseIdVxIq, no detection runs here.
            Return _detectedLocalMac
        End Get
    End Property

    Public Function GetApplicationType() As Core.ILicenseId.Type Implements Core.ILicenseId.GetApplicationType
        Return ApplicationType()
    End Function

    Public Function CheckUniqueId(licensedUniqueId As String) As String Implements Core.ILicenseId.CheckUniqueId
        ' No provider MAC gives an empty string. A MAC whose hash differs from the licensed id
        ' throws LicensingProviderNotMatchException.
        If String.IsNullOrEmpty(CallProviderMacAddress) Then Return String.Empty

        If licensedUniqueId = UniqueId(CallProviderMacAddress) Then Return CallProviderMacAddress
        Throw New LicensingProviderNotMatchException(My.Resources.XScreenLicenseNotMached, String.Empty)
    End Function

    Public Function GetUniqueId() As String Implements Core.ILicenseId.GetUniqueId
        Return UniqueId()
    End Function

    Public ReadOnly Property LockedMaster As Boolean Implements Core.ILicenseId.LockedMaster
        Get
            Return False
        End Get
    End Property

    Public Function GetProviderUniqueId() As String Implements Core.ILicenseId.GetProviderUniqueId
        Return String.Empty
    End Function

    Public Function GetLocalUniqueId() As String Implements Core.ILicenseId.GetLocalUniqueId
        Return String.Empty
    End Function

    Protected Overrides Function GetSpecficProviderMacAddress(ip As String, user As String, password As String) As String

        Try
            ' A False result shows the Nx failure message and returns Nothing. Exceptions, such as
            ' a failed connection rethrown by the base check, land in the Catch.
            If Not CheckFirmwareVersion(ip) Then

                BBMessageBox.Show(_firmwareCheckMethod.FirmwareFailedMessage, _
                                          Application.ProductName, _
                                          MessageBoxButtons.OK, _
                                          MessageBoxIcon.Exclamation _
                                          )

                Return Nothing

            End If
        Catch
            ' If the connection fails, the firmware check will throw an exception, this is when the Exception is displayed
            ConfirmConnectionSettings(ip)
            Return String.Empty
        End Try

        ' Port 24 matches FirmwareCheckNx.FirmwarePort, and the third argument matches the one the
        ' base firmware check passes.
        Dim telnet As New TelnetClient(IPAddress.Parse(ip), 24, 3)
        Try
            telnet.Connect()
            telnet.WaitFor(String.Empty)
            telnet.SendAndWait("login Telos", "Logged in with user rights.")
            ' Clearing the log after login means the scan below sees only the ipmac reply, not the
            ' banner or login text.
            telnet.ClearSessionLog()

            telnet.SendAndWait("ipmac", "Current MAC address is:")
            ' Splitting on both CR and LF also yields empty entries, which fail the prefix test.
            ' The first line with the prefix has it stripped, then is trimmed and upper-cased; for
            ' example, "Current MAC address is: 00-0a-1b" gives "00-0A-1B".
            For Each all As String In telnet.SessionLog.Split(vbCrLf.ToCharArray)
                If all.StartsWith("Current MAC address is:") Then
                    Dim result As String = all.Replace("Current MAC address is:", String.Empty).Trim.ToUpper
                    Return result
                End If
            Next
            ' A reply with no matching line is treated as a failure and handled by the Catch
            ' below, like a connection error.
            Throw New ApplicationException(My.Resources.XScreenNoMacAddr)

        Catch ex As Exception
            Log.General.WriteError(ex.Message)
            ConfirmConnectionSettings(ip)
            Return String.Empty
        Finally
            ' Disconnect runs after the return value is fixed, on the failure path as well.
            telnet.Disconnect()
        End Try

    End Function

#End Region

End Class
