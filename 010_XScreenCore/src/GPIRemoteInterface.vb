' Drives GPI contact outputs from a CallProvider's call activity. Each distinct provider name gets
' one ringing output, and each device with a positive OwnerIndex gets one occupied output. Hook
' must run first: it assigns the provider, records its lines and devices, and subscribes to their
' session events. Every line session event recounts, across all recorded lines, the received but
' unestablished calls per provider. A ringing output changes only when that count crosses zero.
' Device events set occupied on a device's first session and clear it when its last session
' leaves.
Imports VelroTo.Common

Friend MustInherit Class GPIRemoteInterface

Inherits RemoteInterface

''' <summary>
''' Per provider name: the output index, the ringing calls found by the latest recount, and the last
''' ringing state sent, so outputs are switched only on transitions.
''' </summary>
Private Class ProviderState

Public ReadOnly ProviderIndex As Integer
Public RingingCalls As Integer
Public Ringing As Boolean

Public Sub New(ByVal index As Integer)
ProviderIndex = index
End Sub

End Class

Private WithEvents _CallProvider As CallProvider
''' <summary>
''' Keyed by VirtualLine.ProviderName; the index is the dictionary Count at insertion, so the first
''' name seen gets 0, the next 1, and so on.
''' </summary>
Private _Providers As New Dictionary(Of String, ProviderState)
Private _Lines As New List(Of VirtualLine)
''' <summary>
''' A device's position here is its occupied output index. Removing a device shifts every later
''' device down by one.
''' </summary>
Private _Devices As New List(Of VirtualDevice)

''' <summary>
''' Assigning the WithEvents field also attaches the DeviceAdded, DeviceRemoved, LineAdded and
''' LinesCleared handlers below.
''' </summary>
Protected Sub Hook(ByVal callProvider As CallProvider)
_CallProvider = callProvider
Dim virtualLine As VirtualLine
For Each virtualLine In _
_CallProvider.Lines.Values
_Lines.Add(virtualLine)
If (Not _Providers.ContainsKey(virtualLine.ProviderName)) Then
_Providers.Add(virtualLine.ProviderName, _
New ProviderState(_Providers.Count))
End If
HandleLine(virtualLine, True)
' A line may already carry a session when hooked, so states are recounted at once rather than
' waiting for the next session event.
If (virtualLine.PhonecallSession IsNot Nothing) Then _
CheckLineStates(Nothing)
Next
Dim virtualDevice As VirtualDevice
For Each virtualDevice In _
_CallProvider.Devices.Values
AddDevice(virtualDevice)
Next
End Sub

Private Sub AddDevice(ByVal device As VirtualDevice)
' Devices with OwnerIndex zero or less get no session handlers and no output index.
If (device.OwnerIndex > 0) Then
HandleDevice(device, True)
_Devices.Add(device)
End If
End Sub

Private Sub _CallProvider_DeviceAdded( _
ByVal sender As Object, ByVal e As DeviceEventArgs) _
Handles _CallProvider.DeviceAdded
AddDevice(e.VirtualDevice)
End Sub

Private Sub _CallProvider_DeviceRemoved( _
ByVal sender As Object, ByVal e As DeviceEventArgs) _
Handles _CallProvider.DeviceRemoved
' Detaches unconditionally; RemoveHandler on a handler that was never added has no effect.
HandleDevice(e.VirtualDevice, False)
If (e.VirtualDevice.OwnerIndex > 0) Then _
_Devices.Remove(e.VirtualDevice)
End Sub

Private Sub _CallProvider_LineAdded( _
ByVal sender As Object, ByVal e As LineEventArgs) _
Handles _CallProvider.LineAdded
_Lines.Add(e.VirtualLine)
If (Not _Providers.ContainsKey(e.VirtualLine.ProviderName)) Then
_Providers.Add(e.VirtualLine.ProviderName, _
New ProviderState(_Providers.Count))
End If
' The new line is already in _Lines, so its session counts in this recount.
If (e.Session IsNot Nothing) Then _
CheckLineStates(Nothing)
HandleLine(e.VirtualLine, True)
End Sub

Private Sub HandleLine(ByVal virtualLine As VirtualLine, _
ByVal handle As Boolean)
If (handle) Then
AddHandler virtualLine.SessionAdded, _
AddressOf VirtualLine_SessionAdded
AddHandler virtualLine.SessionRemoving, _
AddressOf VirtualLine_SessionRemoving
AddHandler virtualLine.SessionEstablished, _
AddressOf VirtualLine_SessionEstablished
Else
RemoveHandler virtualLine.SessionAdded, _
AddressOf VirtualLine_SessionAdded
RemoveHandler virtualLine.SessionRemoving, _
AddressOf VirtualLine_SessionRemoving
RemoveHandler virtualLine.SessionEstablished, _
AddressOf VirtualLine_SessionEstablished
End If
End Sub

Private Sub HandleDevice(ByVal virtualDevice As VirtualDevice, _
ByVal handle As Boolean)
If (handle) Then
AddHandler virtualDevice.SessionAdded, _
AddressOf VirtualDevice_SessionAdded
AddHandler virtualDevice.SessionRemoved, _
AddressOf VirtualDevice_SessionRemoved
Else
RemoveHandler virtualDevice.SessionAdded, _
AddressOf VirtualDevice_SessionAdded
RemoveHandler virtualDevice.SessionRemoved, _
AddressOf VirtualDevice_SessionRemoved
End If
End Sub

Private Sub VirtualLine_SessionAdded( _
ByVal sender As Object, ByVal e As EventArgs)
CheckLineStates(Nothing)
End Sub

Private Sub VirtualLine_SessionRemoving( _
ByVal sender As Object, ByVal e As EventArgs)
Dim virtualLine As VirtualLine = DirectCast(sender, VirtualLine)
' The line still holds the departing session while this event runs, so it is passed in to be
' excluded from the count.
CheckLineStates(virtualLine.PhonecallSession)
End Sub

Private Sub VirtualLine_SessionEstablished( _
ByVal sender As Object, ByVal e As EventArgs)
CheckLineStates(Nothing)
End Sub

Private Sub VirtualDevice_SessionAdded( _
ByVal sender As Object, ByVal e As EventArgs)
Dim virtualDevice As VirtualDevice = DirectCast(sender, VirtualDevice)
DeviceOccupied(virtualDevice)
End Sub

Private Sub VirtualDevice_SessionRemoved( _
ByVal sender As Object, ByVal e As EventArgs)
Dim virtualDevice As VirtualDevice = DirectCast(sender, VirtualDevice)
DeviceCleared(virtualDevice)
End Sub

Private Sub _CallProvider_LinesCleared( _
ByVal sender As Object, ByVal e As EventArgs) _
Handles _CallProvider.LinesCleared
Dim virtualLine As VirtualLine
' Handlers are detached before _Lines is cleared. _Providers keeps its entries, so the recount
' that follows finds zero ringing calls and drops every ringing output that is on.
For Each virtualLine In _CallProvider.Lines.Values
HandleLine(virtualLine, False)
Next
_Lines.Clear()
CheckLineStates(Nothing)
End Sub

''' <summary>
''' Recounts from scratch. For example, provider index 0 has one received, unestablished call and
''' Ringing is False, so SetServiceRinging(0) runs. Once that call is established the count is 0, so
''' SetServiceNotRinging(0) runs.
''' </summary>
Private Sub CheckLineStates( _
ByVal removingCall As PhonecallSession)
For Each provider As ProviderState In _Providers.Values
provider.RingingCalls = 0
Next
Dim virtualLine As VirtualLine
For Each virtualLine In _Lines
If (Not Object.ReferenceEquals( _
virtualLine.PhonecallSession, removingCall)) Then
If (virtualLine.PhonecallSession IsNot Nothing) Then
If ((Not virtualLine.PhonecallSession.Established) _
AndAlso _
(virtualLine.PhonecallSession.Received)) Then
_Providers(virtualLine.ProviderName).RingingCalls += 1
End If
End If
End If
Next
For Each provider As ProviderState In _Providers.Values
If ((provider.RingingCalls = 0) AndAlso (provider.Ringing)) Then
SetServiceNotRinging(provider.ProviderIndex)
provider.Ringing = False
ElseIf ((provider.RingingCalls > 0) AndAlso (Not provider.Ringing)) Then
SetServiceRinging(provider.ProviderIndex)
provider.Ringing = True
End If
Next
End Sub

Private Sub DeviceOccupied(ByVal device As VirtualDevice)
Dim deviceIndex As Integer = _Devices.IndexOf(device)
' Fires only on the transition to exactly one session, so a second concurrent call does not signal
' again.
If ((deviceIndex >= 0) AndAlso _
(device.PhonecallSessions.Count = 1)) Then
SetDeviceOccupied(deviceIndex)
End If
End Sub

Private Sub DeviceCleared(ByVal device As VirtualDevice)
Dim deviceIndex As Integer = _Devices.IndexOf(device)
' Clears only when the last session has gone.
If ((deviceIndex >= 0) AndAlso _
(device.PhonecallSessions.Count = 0)) Then
SetDeviceCleared(deviceIndex)
End If
End Sub

Public Sub SetDeviceCleared(ByVal deviceIndex As Integer)
Select Case deviceIndex
' Only indices 0 to 3 reach the subclass; a fifth or later device never switches an output.
Case 0 To 3
Log.WriteLine( _
"{0} - Setting device {1} idle", _
New Object() {ToString(), deviceIndex})
Me.SetOccupiedState(deviceIndex, False)
End Select
End Sub

Public Sub SetDeviceOccupied(ByVal deviceIndex As Integer)
Select Case deviceIndex
Case 0 To 3
Log.WriteLine( _
"{0} - Setting device {1} occupied", _
New Object() {ToString(), deviceIndex})
Me.SetOccupiedState(deviceIndex, True)
End Select
End Sub

Public Sub SetServiceNotRinging(ByVal serviceIndex As Integer)
Select Case serviceIndex
' As with devices, only the first four providers seen drive a ringing output.
Case 0 To 3
Log.WriteLine( _
"{0} - Setting service {1} idle", _
New Object() {ToString(), serviceIndex})
Me.SetRingingState(serviceIndex, False)
End Select
End Sub

Public Sub SetServiceRinging(ByVal serviceIndex As Integer)
Select Case serviceIndex
Case 0 To 3
Log.WriteLine( _
"{0} - Setting service {1} ringing", _
New Object() {ToString(), serviceIndex})
Me.SetRingingState(serviceIndex, True)
End Select
End Sub

Protected Overridable Sub AnswerDevice(ByVal deviceIndex As Integer)
' deviceIndex must be a valid position in _Devices, or the List indexer throws.
Dim vd As VirtualDevice = _Devices(deviceIndex)
If (vd IsNot Nothing) Then vd.AnswerNextAsync()
End Sub

Protected Overridable Sub DropDevice(ByVal deviceIndex As Integer)
Dim vd As VirtualDevice = _Devices(deviceIndex)
If ((vd IsNot Nothing) AndAlso _
(vd.PhonecallSessions.Count > 0)) Then
' Drops only the device's first session.
vd.DropCallAsync(vd.FirstSession.PhonecallSessionGuid)
End If
End Sub

Protected Overridable Sub FaderClosedChanged( _
ByVal deviceIndex As Integer, ByVal faderClosed As Boolean)
Dim vd As VirtualDevice = _Devices(deviceIndex)
If (vd IsNot Nothing) Then vd.FaderClosed = faderClosed
End Sub

''' <summary>
''' Implementations switch the physical contact; contactClosed True means the device is occupied.
''' </summary>
Public MustOverride Sub SetOccupiedState( _
ByVal deviceIndex As Integer, ByVal contactClosed As Boolean)

''' <summary>
''' Implementations switch the provider's ringing contact; contactClosed True means ringing.
''' </summary>
Public MustOverride Sub SetRingingState( _
ByVal providerIndex As Integer, ByVal contactClosed As Boolean)

End Class
