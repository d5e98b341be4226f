' Call provider client for Vx setups. The constructor asks for talent or producer mode up front
' and throws OperationCanceledException if the user declines. InitLocalDevices reads the settings
' INI file and registers at most one local device: either a softphone device fed by a VoIP phone,
' or a VSet device at a configured IP address. VoIP audio start and stop go to that phone, and
' Disconnect and Dispose both tear it down.
Imports System.Windows.Forms
Imports XScreen.Core
Imports VelroTo.VX
Imports VelroTo.Common

Public Class CallProviderClientVx
    Inherits CallProviderClient

#Region "Properties"

    ''' <summary>
    ''' This is set only when the softphone is enabled. It supplies the registered device's audio
    ''' and handles VoIP audio start and stop.
    ''' </summary>
    Private _VoipVxPhone As XScreen.VoipVxPhone
    Private WithEvents _virtualDeviceBuddyHandsetVx As VirtualDeviceBuddyHandsetVx

#End Region

#Region "Constructor"

    Public Sub New(ByVal owner As Form, ByVal client As BinaryClient, ByVal dialResult As DialResultDelegate, ByVal version As System.Version)
        MyBase.New(owner, client, dialResult, version)
        If Not SelectTalentOrProducerMode(Core.My.Resources.Resources.IQIcon) Then
            Throw New OperationCanceledException()

        End If
        ' This stays False until InitLocalDevices registers a device.
        _hasLocalDevices = False
    End Sub

#End Region


#Region "Public Method"

    Public Overrides Function ScreenButtonVisible() As Boolean
        Return True
    End Function

    Public Overrides Sub InitLocalDevices()
        Try

            ' Local devices are set up for Vx-based providers or for any non-Lite license;
            ' otherwise none are created.
            If Globals.VxBasedCallProvider Or Not Licensing.Lite Then
                ' The softphone takes precedence over VSet, and each setting enables its device
                ' only when it reads exactly "true".
                If (VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "softphoneenabled", "false") = "true") Then

                    _virtualDeviceBuddyHandsetVx = New VirtualDeviceBuddyHandsetVx(Color.Aqua, Globals.ClientGuid, 0, "", _Owner, Me, VirtualDevice.DeviceTypes.BuddyVx)
                    Dim sSoftPhoneExtensionIn As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "softphonein", String.Empty)
                    Dim sSoftPhoneExtensionOut As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "softphoneout", String.Empty)
                    ' The phone is named by both extensions joined with a slash; for example, in
                    ' 201 and out 202 give "201/202".
                    _VoipVxPhone = New VoipVxPhone(String.Format("{0}/{1}", sSoftPhoneExtensionIn, sSoftPhoneExtensionOut))

                    ' The device registered here is a plain VirtualDevice carrying the phone's
                    ' audio device, not the buddy handset created above.
                    Dim vDev As New VirtualDevice(Color.Aqua, Globals.ClientGuid, 0, "", 1, VirtualDevice.DeviceTypes.BuddyVx)

                    vDev.AudioDevice = _VoipVxPhone.AudioDevice
                    vDev.Handset = True


                    InitLocalDevice(vDev, False)

                    _hasLocalDevices = True

                ElseIf VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "vsetenabled", "false") = "true" Then

                    Dim vDev As New VirtualDevice(Color.Aqua, Globals.ClientGuid, 0, "", 1, VirtualDevice.DeviceTypes.BuddyNx)
                    vDev.DeviceName = "VSet Buddy"
                    ' When no address is configured, the value falls back to the string "null".
                    vDev.DeviceIPAddress = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "Vset", "ipaddress", "null")
                    vDev.Handset = True
                    InitLocalDevice(vDev, False)
                    _hasLocalDevices = True
                End If
            End If

        Catch e As Exception
            ' Logged, not rethrown: OnConnected runs this on a pool thread.
            Log.General.WriteError("InitLocalDevices - {0}", e.ToString)
        End Try
    End Sub


    Public Overrides Sub RemoveLocalDevices()
        If _virtualDeviceBuddyHandsetVx IsNot Nothing Then
            _virtualDeviceBuddyHandsetVx.Dispose()
        End If
        If _VoipVxPhone IsNot Nothing Then
            _VoipVxPhone.CleanUp()
        End If
    End Sub

    Public Overrides Sub OnStartVoipAudio(ByVal deviceGuid As System.Guid, ByVal e As StartAudioEventArgs)
        ' Audio goes to the single softphone created in InitLocalDevices, whichever device the
        ' guid names.
        _VoipVxPhone.StartAudio(e)

    End Sub

    Public Overrides Sub OnStopVoipAudio(ByVal deviceGuid As System.Guid)
        _VoipVxPhone.StopAudio(Guid.Empty)
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        RemoveLocalDevices()
    End Sub

    Public Overrides Sub Disconnect()
        ' Local devices are torn down on disconnect as well as on dispose.
        MyBase.Disconnect()
        RemoveLocalDevices()
    End Sub

    ''' <summary>
    ''' Screening does nothing for this client.
    ''' </summary>
    Public Overrides Sub ScreenCall(ByVal line As Core.VirtualLine)
    End Sub

#End Region

End Class
