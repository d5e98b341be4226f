' Drives an Nx buddy handset for a call provider client. InitLocalDevices creates the handset and
' then asks the user to choose talent or producer mode, and that mode then decides whether
' screening happens and whether the screen button shows. Director button presses go down to the
' handset, and its button state changes come back up through OnButtonStateChanged. Dispose and
' RemoveLocalDevices release the handset.
Imports XScreen.Core
Imports VelroTo.VX

Public Class CallProviderClientNx
    Inherits CallProviderClient

#Region "Properties"

    Private WithEvents _virtualDeviceBuddyHandsetNx As VirtualDeviceBuddyHandsetNx

#End Region

#Region "Constructor"

    Public Sub New(ByVal owner As Form, ByVal client As Core.BinaryClient, ByVal dialResult As DialResultDelegate, ByVal version As System.Version)
        MyBase.New(owner, client, dialResult, version)
    End Sub

#End Region

#Region "Public Method"

    Public Overrides Sub InitLocalDevices()
        Try

            ' The field is declared WithEvents, so from this assignment on the handset's
            ' ButtonStateChanged reaches NxButtonStateChanged.
            _virtualDeviceBuddyHandsetNx = New VirtualDeviceBuddyHandsetNx(Color.Aqua, Globals.ClientGuid, 0, "", _Owner, Me)
            _virtualDeviceBuddyHandsetNx.DeviceType = VirtualDevice.DeviceTypes.BuddyNx
            InitLocalDevice(_virtualDeviceBuddyHandsetNx, False)
        Catch e As OperationCanceledException
            Throw New OperationCanceledException()
        Catch e As InvalidOperationException
        End Try

        ' If the user cancels the mode dialog, setup is logged and aborted with
        ' OperationCanceledException.
        If Not SelectTalentOrProducerMode(Core.My.Resources.Resources.NxIcon) Then
            VelroTo.Common.Log.General.WriteLine("User pressed cancel at the mode selection secreen")
            Throw New OperationCanceledException()
        End If

    End Sub

    Public Overrides Function ScreenButtonVisible() As Boolean
        ' The button shows only in producer mode.
        Return _handsetMode = HandsetOperationMode.ModeProducer
    End Function

    Public Overrides Sub RemoveLocalDevices()
        If _virtualDeviceBuddyHandsetNx IsNot Nothing Then
            _virtualDeviceBuddyHandsetNx.Dispose()
        End If
    End Sub


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        ' The handset is released only after the base class has disposed.
        RemoveLocalDevices()
    End Sub

    Public Overloads Sub HandsetDeviceAddedNx(ByVal deviceName As String, ByVal deviceMode As XScreen.Core.CallProvider.HandsetOperationMode)
        HandsetDeviceAddedClient(deviceName, deviceMode)
    End Sub

    Public Sub PushDirectorButton(ByVal type As NxDirectorButtonType, ByVal btnDown As Boolean)
        ' Presses are dropped when no handset has been created.
        If _virtualDeviceBuddyHandsetNx IsNot Nothing Then
            _virtualDeviceBuddyHandsetNx.PushDirectorButton(type, btnDown)
        End If
    End Sub

    Private Sub NxButtonStateChanged(ByVal btnType As NxDirectorButtonType, ByVal bOn As Boolean) Handles _virtualDeviceBuddyHandsetNx.ButtonStateChanged
        OnButtonStateChanged(New XScreen.Core.ButtonStateChangedEventArgs(btnType, bOn))
    End Sub

    Public Overloads Overrides Sub ScreenCall(ByVal line As Core.VirtualLine)
        If Not _virtualDeviceBuddyHandsetNx Is Nothing Then
            ' Screening reaches the handset only in producer mode; in any other mode the call is
            ' ignored.
            If _handsetMode = CallProvider.HandsetOperationMode.ModeProducer Then
                _virtualDeviceBuddyHandsetNx.Screencall(line)
            End If
        End If
    End Sub

#End Region

End Class
