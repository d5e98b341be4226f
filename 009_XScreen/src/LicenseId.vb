' Builds XScreen licence identifiers by hashing MAC addresses of the call-provider hardware and,
' for VX-family providers, of the local network adapter. The abstract LicenseId base supplies
' hashing, settings lookup, the telnet firmware check and adapter discovery. Derived classes pick
' an IFirmwareCheck and fetch the provider MAC in their own way. Control runs from a read of
' CallProviderMacAddress through GetCallProviderMacAddress into the derived
' GetSpecficProviderMacAddress, which checks firmware before it reads the MAC. Detected MACs are
' cached in protected fields, the firmware check object is fixed once in the base constructor, and
' connection failures end in ConfirmConnectionSettings, which exits the application.
Option Explicit On
Option Strict On

#Region "IMPORTS"

Imports System.Linq
Imports System.Text
Imports System.Net
Imports System.Net.NetworkInformation
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports System.Security.Cryptography
Imports VelroTo.Net
Imports VelroTo.VX
Imports XScreen.Core
#End Region

#Region "BASE"

Public MustInherit Class LicenseId

#Region "VARS"

    ''' <summary>
    ''' Cached provider MAC. It stays empty when detection fails, so the next read of
    ''' CallProviderMacAddress runs detection again.
    ''' </summary>
    Protected _detectedCallProvMac As String = String.Empty

    ''' <summary>
    ''' Cached local adapter MAC, filled lazily by LicenseIdVxIq.LocalMacAddress.
    ''' </summary>
    Protected _detectedLocalMac As String = String.Empty

    ''' <summary>
    ''' Set once by the constructor, to FirmwareCheckNoCheck when skipfirmwarecheck is on and to the
    ''' derived FirmwareCheckMethod otherwise. CheckFirmwareVersion and the derived MAC readers read
    ''' it.
    ''' </summary>
    Protected _firmwareCheckMethod As IFirmwareCheck

#End Region
    
#Region "PROPERTIES"

    ''' <summary>
    ''' Get Call provider hardware MAC address
    ''' </summary>
    ''' <returns>Call provider MAC address</returns>
    Protected MustOverride ReadOnly Property CallProviderMacAddress() As String

    ''' <summary>
    ''' Read from the base constructor, so an override runs before the derived class's own
    ''' initialisers and constructor body. The shown overrides only create a new check object.
    ''' </summary>
    Protected MustOverride ReadOnly Property FirmwareCheckMethod() As IFirmwareCheck

    ''' <summary>
    ''' Receives the settings that have already been read. It returns the MAC text, or Nothing or an
    ''' empty string when the firmware check or the connection fails.
    ''' </summary>
    Protected MustOverride Function GetSpecficProviderMacAddress(ip As String, user As String, password As String) As String

#End Region

#Region "FUNCTIONS"

    ''' <summary>
    ''' Generate license ID using supplized MAC address to form key
    ''' </summary>
    Protected Function UniqueId(mac As String) As String
        ' Callers pass either a single MAC or the provider|local pair built by LicenseIdVxIq.
        Return GetUniqueId("XScreen{0}", mac)
    End Function

    ''' <summary>
    ''' Generate license ID using Call Provider hardware MAC  address to form key
    ''' </summary>
    Protected Function UniqueId() As String
        ' Reading CallProviderMacAddress can start detection, including the firmware check and
        ' dialogs, when nothing is cached yet.
        Return GetUniqueId("XScreen{0}", CallProviderMacAddress)
    End Function

    ''' <summary>
    ''' Generate license ID using mac address from call provider
    ''' </summary>
    Private Shared Function GetUniqueId(format As String, ByVal mac As String) As String
        Using sha As New SHA1Managed
            'Generate a unique id from the primary MAC address
            Dim macId As String = String.Format(format, mac)
            ' ASCII-encodes "XScreen" plus the MAC, hashes it with SHA-1 and Base64-encodes the
            ' 20-byte digest, which always gives 28 characters. For example, mac
            ' "00-11-22-33-44-55" hashes the text "XScreen00-11-22-33-44-55". Equal MAC text
            ' always gives the same id.
            Dim result As String = Convert.ToBase64String(sha.ComputeHash(Encoding.ASCII.GetBytes(macId)))
            sha.Clear()
            Return result
        End Using
    End Function
    
    Protected Function ApplicationType() As ILicenseId.Type
        Return ILicenseId.Type.Xscreen
    End Function

    ''' <summary>
    ''' Detect MAC address of call provider hardware
    ''' </summary>
    ''' <returns>MAC address</returns>
    Protected Function GetCallProviderMacAddress() As String

        Dim ip As String = IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "address", String.Empty)
        ' An empty address means no provider is configured. The user is sent to the settings
        ' dialog and the application exits; no connection is attempted.
        If String.IsNullOrEmpty(ip) Then

            ConfirmConnectionSettings(ip)

            Return Nothing
        End If

        ' When the keys are absent, the user defaults to "user" and the password to empty.
        Dim user As String = IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "user", "user")
        Dim password As String = IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "password", String.Empty)

        Return GetSpecficProviderMacAddress(ip, user, password)

    End Function

    Protected Function GetLocalMacAddress() As String
        ' Strict mode (loose False) leaves out wireless and Bluetooth adapters. Only the first
        ' adapter in enumeration order is logged and used. With no adapter, Nothing is returned
        ' and the local MAC stays uncached.
        For Each adapter As NetworkInterface In GetAdapters(False)
            Log.General.WriteLine("Primary NIC: {0}", adapter.Description)
            Return MacAddressToString(adapter)
        Next

        Return Nothing
    End Function

    Protected Overridable Function CheckFirmwareVersion(ip As String) As Boolean

        ' When no check is required, no connection is made and True is returned.
        If _firmwareCheckMethod.FirmwareCheckRequired Then

            Dim telnetClient As New TelnetClient(IPAddress.Parse(ip), _firmwareCheckMethod.FirmwarePort, 3)

            Try
                telnetClient.Connect()
                ' WaitFor reads until the check's marker text appears. The accumulated SessionLog
                ' is what gets parsed, not a return value.
                telnetClient.WaitFor(_firmwareCheckMethod.FirmwareWaitFor)
                Return _firmwareCheckMethod.CheckFirmwareVersion(telnetClient.SessionLog)
            Catch ex As TimeoutException
                ' A timeout still parses whatever arrived before it, so the result depends on that
                ' text and the call does not abort.
                Return _firmwareCheckMethod.CheckFirmwareVersion(telnetClient.SessionLog)
            Catch ex As Exception
                ' Other failures are logged and rethrown. The derived MAC readers catch them and
                ' open the connection settings dialog.
                Log.General.WriteError("Failed to connect to {0} to get firmware version - {1}", Globals.CallProvider.ToString, ex.Message)
                Throw
            Finally
                ' Disconnect runs on every path, including the rethrow.
                telnetClient.Disconnect()
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' Warn user of the failure to connect to the callprovider and display connection settings to aid user
    ''' </summary>
    ''' <param name="ip"></param>
    ''' <remarks></remarks>
    Protected Sub ConfirmConnectionSettings(ByVal ip As String)

        ' Warn user that the connection has failed, and allow user to change connection and firmware check parametres
        BBMessageBox.Show(String.Format(My.Resources.XScreenCallProvConnFailMessage, Globals.CallProviderName.ToUpper, ip), _
                        Application.ProductName, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation _
                        )

        ' Opens the dialog on the XScreen settings page with the provider IP box focused, so the
        ' user can correct the address.
        Dim dialog As New DialogSettings
        dialog.radioBtnXScreen.Checked = True
        CType(dialog.SettingsControls(SettingsPageType.XSCREEN), SettingsXScreen).TextBoxCallProviderIP.Focus()

        ' OK sets SignalRestart, which Main checks after the message loop ends and then relaunches
        ' the application. The application exits either way, so callers only return a placeholder
        ' afterwards.
        If dialog.ShowDialog() = DialogResult.OK Then
            Globals.SignalRestart = True
        End If
        Application.Exit()

    End Sub

    ''' <summary>
    ''' Returns a list of primary adapters that are considered physical (physical enough for the purpose of this class).
    ''' </summary>
    ''' <param name="loose">Bool</param>
    ''' <returns>A list of suitable adapters</returns>
    ''' <remarks>
    ''' Includes:
    ''' - LAN adapters: Ethernet, Gigabit Ethernet
    ''' - Wireless adapters: 802.x
    ''' </remarks>
    Public Function GetAdapters(ByVal loose As Boolean) As List(Of NetworkInterface)
        Dim actualNics As New List(Of NetworkInterface)
        Dim inets As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        For Each adapter As NetworkInterface In inets
            ' A wireless adapter matches the first Case and is added only when loose. Ethernet and
            ' Gigabit adapters are added unless their name or description mentions Bluetooth in
            ' any letter case; for those, loose decides. Adapter types not listed in either Case
            ' are never added.
            Select Case adapter.NetworkInterfaceType

                Case NetworkInterfaceType.Wireless80211
                    If loose Then actualNics.Add(adapter)

                Case NetworkInterfaceType.Ethernet, NetworkInterfaceType.Wireless80211, NetworkInterfaceType.GigabitEthernet
                    If adapter.Name.ToUpperInvariant.Contains("BLUETOOTH") OrElse adapter.Description.ToUpperInvariant.Contains("BLUETOOTH") Then
                        If loose Then actualNics.Add(adapter)
                    Else
                        actualNics.Add(adapter)
                    End If

            End Select
        Next
        Return actualNics
    End Function

    Private Function MacAddressToString(ByVal Entry As NetworkInterface) As String

        Dim sb As New StringBuilder

        ' Each byte becomes two upper-case hex digits followed by '-', and the last '-' is
        ' trimmed. For example, bytes 00 1A 2B 3C 4D 5E give "00-1A-2B-3C-4D-5E". An empty
        ' physical address gives an empty string.
        For Each b As Byte In Entry.GetPhysicalAddress.GetAddressBytes
            sb.AppendFormat("{0:X2}-", b)
        Next

        Return sb.ToString.TrimEnd("-"c)
    End Function

#End Region

    Protected Sub New()
        ' Detect firmware check
        Dim skipfirmwarecheck As Boolean = CBool(IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "skipfirmwarecheck", "0"))
        If skipfirmwarecheck Then
            _firmwareCheckMethod = New FirmwareCheckNoCheck
        Else
            ' FirmwareCheckMethod builds a new instance on every read, so it is read once here and
            ' kept in the field.
            _firmwareCheckMethod = FirmwareCheckMethod
        End If
    End Sub
End Class
#End Region

#Region "VXIQ"

''' <summary>
''' Licence identity for VX-family providers. The id hashes the provider MAC and the local MAC
''' together, and the provider MAC is read through a VX TCP client after the firmware check.
''' </summary>
Public Class LicenseIdVxIq
    Inherits LicenseId
    Implements XScreen.Core.ILicenseId

    Protected Overrides ReadOnly Property FirmwareCheckMethod() As IFirmwareCheck
        Get
            Return New FirmwareCheckiQ
        End Get
    End Property

    ''' <summary>
    ''' Get Call provider hardware MAC address
    ''' </summary>
    ''' <returns>Call provider MAC address</returns>
    Protected Overrides ReadOnly Property CallProviderMacAddress() As String Implements Core.ILicenseId.CallProviderMacAddress
        Get
            ' An empty detection result is not cached, so each later read retries detection,
            ' dialogs included.
            If String.IsNullOrEmpty(_detectedCallProvMac) Then _detectedCallProvMac = GetCallProviderMacAddress()
            Return _detectedCallProvMac
        End Get
    End Property

    Public Function GetApplicationType() As XScreen.Core.ILicenseId.Type Implements Core.ILicenseId.GetApplicationType
        Return ApplicationType()
    End Function

    ''' <summary>
    ''' Detect MAC address of the local network adapter
    ''' </summary>
    ''' <returns>MAC address</returns>
    Public ReadOnly Property LocalMacAddress() As String Implements Core.ILicenseId.LocalMacAddress
        Get
            If String.IsNullOrEmpty(_detectedLocalMac) Then _detectedLocalMac = GetLocalMacAddress()
            Return _detectedLocalMac
        End Get
    End Property

    Public Function CheckUniqueId(licensedUniqueId As String) As String Implements Core.ILicenseId.CheckUniqueId
        Dim combinedId As String = GetCombinedMacString()

        ' Without both MACs there is nothing to compare, and an empty string is returned instead
        ' of an exception. Only an id that is present but different throws.
        If String.IsNullOrEmpty(combinedId) Then Return String.Empty
        ' On a match the provider MAC is returned to the caller.
        If licensedUniqueId = UniqueId(combinedId) Then Return CallProviderMacAddress

        Throw New LicensingProviderNotMatchException(My.Resources.XScreenLicenseNotMached, String.Empty)
    End Function

    Public Function GetUniqueId() As String Implements Core.ILicenseId.GetUniqueId
        Return UniqueId(GetCombinedMacString())
    End Function

    Public Overridable ReadOnly Property LockedMaster As Boolean Implements Core.ILicenseId.LockedMaster
        Get
            Return True
        End Get
    End Property

    Private Function GetCombinedMacString() As String
        ' Reading the properties first fills the caches, so the fields used in the format are
        ' populated. For example, "00-11-22-33-44-55" and "66-77-88-99-AA-BB" give
        ' "00-11-22-33-44-55|66-77-88-99-AA-BB".
        If String.IsNullOrEmpty(CallProviderMacAddress) Then Return String.Empty
        If String.IsNullOrEmpty(LocalMacAddress) Then Return String.Empty
        Return String.Format("{0}|{1}", _detectedCallProvMac, _detectedLocalMac)
    End Function

    Public Function GetProviderUniqueId() As String Implements Core.ILicenseId.GetProviderUniqueId
        Return UniqueId(CallProviderMacAddress)
    End Function

    Public Function GetLocalUniqueId() As String Implements Core.ILicenseId.GetLocalUniqueId
        Return UniqueId(LocalMacAddress)
    End Function

    Protected Overrides Function GetSpecficProviderMacAddress(ip As String, user As String, password As String) As String
        Dim mac As String = String.Empty

        Try

            ' A failed check shows the check's message and returns Nothing, which leaves the cache
            ' empty. An exception from the check falls to the Catch below.
            If Not CheckFirmwareVersion(ip) Then

                BBMessageBox.Show(_firmwareCheckMethod.FirmwareFailedMessage, _
                                          Application.ProductName, _
                                          MessageBoxButtons.OK, _
                                          MessageBoxIcon.Exclamation _
                                          )
                Return Nothing

            End If

            ' The Using block disposes the client before the MAC is returned.
            Using vx As VxTcpClientImmediateConnect = New VxTcpClientImmediateConnect(IPAddress.Parse(ip), user, password)
                mac = vx.GetMacAddress("-"c)
            End Using

            If String.IsNullOrEmpty(mac) Then Return String.Empty

            Return mac

        Catch ex As Exception

            ' Any connection or parsing failure sends the user to the settings dialog, which exits
            ' the application.
            ConfirmConnectionSettings(ip)

            Return String.Empty

        End Try

    End Function

End Class

#End Region

#Region "VX"

''' <summary>
''' Uses the same VX identity scheme with the VX firmware check, which requires server_version 1.1
''' or later.
''' </summary>
Public Class LicenseIdVx
    Inherits LicenseIdVxIq

    Protected Overrides ReadOnly Property FirmwareCheckMethod() As IFirmwareCheck
        Get
            Return New FirmwareCheckVx
        End Get
    End Property

    Public Overrides ReadOnly Property LockedMaster As Boolean
        Get
            Return True
        End Get
    End Property

End Class

#End Region
