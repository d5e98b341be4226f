Option Strict On

Imports VelroTo.Net
Imports System.Collections.Generic

' ******************************************************************************
' TcpServerRemoteInterface
' ******************************************************************************

Friend Class TcpServerRemoteInterface
	Inherits RemoteInterface

	''' <summary>
	''' Values are sent as integer packet ids through CInt in SendToClients and NewClient, so
	''' clients depend on these numbers; renumbering changes the protocol.
	''' </summary>
	Private Enum ServerMessage
		AddLine = 0
		RemoveAllLines = 1
		AddDevice = 2
		RemoveDevice = 3
		LineCall = 4
		LineClear = 5
		DeviceCall = 6
		DeviceClear = 7
	End Enum


	''' <summary>
	''' Packet ids received from clients are cast to this enum in Client_DataReceived, so these
	''' numbers must match what clients send.
	''' </summary>
	Private Enum ClientMessage
		DialLine = 0
		Hold = 1
		HangUp = 2
		UnHold = 3
		Answer = 4
	End Enum


	''' <summary>
	''' Declared WithEvents so the Handles clauses below bind to these fields.
	''' </summary>
	Private WithEvents _CallProvider As CallProvider
	Private WithEvents _Server As New TcpListener

	''' <summary>
	''' Connected clients: each is added in _Tcp_NewClient and removed in Client_Disconnected, and
	''' SendToClients broadcasts to every entry.
	''' </summary>
	Private _Clients As New List(Of BBTcpClient)


	''' <summary>
	''' Subscribes to every existing line and device before listening, so their events are already
	''' forwarded by the time a client can connect.
	''' </summary>
	Friend Sub New(ByVal callProvider As CallProvider)
		_CallProvider = callProvider

		For Each line As virtualLine In _CallProvider.Lines.Values
			HandleLine(line, True)
		Next

		For Each device As VirtualDevice In _CallProvider.Devices.Values
			HandleDevice(device, True)
		Next

		_Server.Listen(Globals.GenericTcpRemoteInterfacePort)
	End Sub


	''' <summary>
	''' The index is the new device's position in Devices.Values enumeration order, counting
	''' handsets; with devices A, B and a new C it is 2, and if the device is not found it equals
	''' the device count.
	''' </summary>
	Private Sub _CallProvider_DeviceAdded(ByVal sender As Object, ByVal e As DeviceEventArgs) Handles _CallProvider.DeviceAdded
		Dim index As Integer = 0
		For Each device As VirtualDevice In _CallProvider.Devices.Values
			If device Is e.VirtualDevice Then Exit For
			index += 1
		Next

		' Parameters are GUID, index, title and fader colour as ARGB, the same order
		' _Tcp_NewClient uses.
		SendToClients(ServerMessage.AddDevice, e.VirtualDevice.GUID.ToString(), index, e.VirtualDevice.DeviceTitle.ToString, e.VirtualDevice.ActiveColourFaderClosed.ToArgb)
		HandleDevice(e.VirtualDevice, True)
	End Sub

	''' <summary>
	''' Unsubscribes first so that no session event from the removed device is forwarded after
	''' clients are told it is gone.
	''' </summary>
	Private Sub _CallProvider_DeviceRemoved(ByVal sender As Object, ByVal e As DeviceEventArgs) Handles _CallProvider.DeviceRemoved
		HandleDevice(e.VirtualDevice, False)
		SendToClients(ServerMessage.RemoveDevice, e.VirtualDevice.GUID)
	End Sub

	''' <summary>
	''' AddLine is sent before any LineCall so clients know the line before a call arrives on it.
	''' </summary>
	Private Sub _CallProvider_LineAdded(ByVal sender As Object, ByVal e As LineEventArgs) Handles _CallProvider.LineAdded
		SendToClients(ServerMessage.AddLine, e.VirtualLine.GUID.ToString(), e.VirtualLine.LineNumber, e.VirtualLine.IdleText)

		If e.Session IsNot Nothing Then
			SendLineCall(e.VirtualLine, e.Session)
		End If
		HandleLine(e.VirtualLine, True)
	End Sub


	''' <summary>
	''' True attaches and False detaches the line's handlers; attaching the same line twice would
	''' forward each event twice, so every True needs a matching False.
	''' </summary>
	Private Sub HandleLine(ByVal virtualLine As VirtualLine, ByVal handle As Boolean)
		If handle Then
			AddHandler virtualLine.SessionAdded, AddressOf VirtualLine_SessionAdded
			AddHandler virtualLine.SessionEstablished, AddressOf VirtualLine_SessionEstablished
			AddHandler virtualLine.PhoneCallVisualsChanged, AddressOf VirtualLine_PhoneCallVisualsChanged
			AddHandler virtualLine.SessionRemoving, AddressOf VirtualLine_SessionRemoving
			AddHandler virtualLine.StateChanged, AddressOf VirtualLine_StateChanged
		Else
			RemoveHandler virtualLine.SessionAdded, AddressOf VirtualLine_SessionAdded
			RemoveHandler virtualLine.SessionEstablished, AddressOf VirtualLine_SessionEstablished
			RemoveHandler virtualLine.PhoneCallVisualsChanged, AddressOf VirtualLine_PhoneCallVisualsChanged
			RemoveHandler virtualLine.SessionRemoving, AddressOf VirtualLine_SessionRemoving
			RemoveHandler virtualLine.StateChanged, AddressOf VirtualLine_StateChanged
		End If
	End Sub


	Private Sub HandleDevice(ByVal virtualDevice As VirtualDevice, ByVal handle As Boolean)
		If handle Then
			AddHandler virtualDevice.SessionAdded, AddressOf VirtualDevice_SessionAdded
			AddHandler virtualDevice.SessionRemoved, AddressOf VirtualDevice_SessionRemoved
		Else
			RemoveHandler virtualDevice.SessionAdded, AddressOf VirtualDevice_SessionAdded
			RemoveHandler virtualDevice.SessionRemoved, AddressOf VirtualDevice_SessionRemoved
		End If
	End Sub


	''' <summary>
	''' The title is the caller's name, else the number, else empty, with the location as subtitle;
	''' the device index counts only non-handset devices.
	''' </summary>
	Private Sub SendLineCall(ByVal virtualLine As VirtualLine, ByVal session As PhonecallSession)

		Try
			If session Is Nothing Then Return
			Dim title As String = Nothing
			Dim subTitle As String = Nothing
			If session IsNot Nothing AndAlso session.Phonecall IsNot Nothing Then
				If Not String.IsNullOrEmpty(session.Phonecall.Name) Then
					title = session.Phonecall.Name
					subTitle = session.Phonecall.Location
				ElseIf Not String.IsNullOrEmpty(session.Phonecall.Number) Then
					title = session.Phonecall.Number
					subTitle = session.Phonecall.Location
				Else
					title = ""
					subTitle = ""
				End If
			End If
			' When the session has no Phonecall the strings are still Nothing here, so they become
			' empty strings before being sent.
			If String.IsNullOrEmpty(title) Then title = ""
			If String.IsNullOrEmpty(subTitle) Then subTitle = ""

			Dim deviceIndex As Integer = -1
			Dim i As Integer = 0

			' i rises by one per non-handset device and stays put for handsets, giving a one-based
			' count, unlike the zero-based AddDevice index; with [D1, handset H, D2] a session on
			' D2 gives 2, on H gives 1, and on none gives -1. When several devices hold the
			' session, the last one wins.
			For Each device In _CallProvider.Devices.Values()
				i += 1
				If device.Handset Then
					i -= 1
				End If

				If device.HasSession(session.PhonecallSessionGuid) Then
					deviceIndex = i
				End If
			Next

			' Parameters are line GUID, line state as an integer, session GUID, device index,
			' title and subtitle.
			SendToClients(ServerMessage.LineCall, virtualLine.GUID.ToString(), CInt(virtualLine.State), session.PhonecallSessionGuid.ToString(), deviceIndex, title, subTitle)

		Catch ex As Exception
			' Errors are logged, not rethrown, so a failure here does not propagate into the line
			' or device event that triggered it.
			RemoteInterface.Log.WriteError("SendLineCall - {0}", ex.ToString)
		End Try


	End Sub


	''' <summary>
	''' Sends only the device's first session, then resends the line holding that same session so
	''' clients also refresh the line view.
	''' </summary>
	Private Sub SendDeviceCall(ByVal virtualDevice As VirtualDevice)
		Try
			Dim session As PhonecallSession = virtualDevice.FirstSession
			If session Is Nothing Then Return
			Dim title As String = Nothing
			Dim subTitle As String = Nothing
			If session IsNot Nothing AndAlso session.Phonecall IsNot Nothing Then
				If Not String.IsNullOrEmpty(session.Phonecall.Name) Then
					title = session.Phonecall.Name
					subTitle = session.Phonecall.Location
				ElseIf Not String.IsNullOrEmpty(session.Phonecall.Number) Then
					title = session.Phonecall.Number
					subTitle = session.Phonecall.Location
				Else
					title = ""
					subTitle = ""
				End If
			End If
			If String.IsNullOrEmpty(title) Then title = ""
			If String.IsNullOrEmpty(subTitle) Then subTitle = ""

			SendToClients(ServerMessage.DeviceCall, virtualDevice.GUID.ToString(), session.PhonecallSessionGuid.ToString(), title, subTitle)


			' Find our line.
			Dim virtualLine As VirtualLine

			' Lines are matched by reference to the session object, and only the first match is
			' updated.
			For Each virtualLine In _CallProvider.Lines.Values
				If virtualLine.PhonecallSession Is session Then

					SendLineCall(virtualLine, session)
					Exit Sub
				End If
			Next
		Catch ex As Exception
			RemoteInterface.Log.WriteError("SendDeviceCall - {0}", ex.ToString)
		End Try
	End Sub


	''' <summary>
	''' Each line event below resends the complete line-call message, so clients always get full
	''' state rather than a delta.
	''' </summary>
	Private Sub VirtualLine_SessionAdded(ByVal sender As Object, ByVal e As EventArgs)
		Dim virtualLine As VirtualLine = CType(sender, VirtualLine)

		SendLineCall(virtualLine, virtualLine.PhonecallSession)
	End Sub


	Private Sub VirtualLine_SessionEstablished(ByVal sender As Object, ByVal e As EventArgs)
		Dim virtualLine As VirtualLine = CType(sender, VirtualLine)

		SendLineCall(virtualLine, virtualLine.PhonecallSession)
	End Sub


	Private Sub VirtualLine_PhoneCallVisualsChanged(ByVal sender As Object, ByVal e As EventArgs)
		Dim virtualLine As VirtualLine = CType(sender, VirtualLine)

		SendLineCall(virtualLine, virtualLine.PhonecallSession)
	End Sub


	Private Sub VirtualLine_SessionRemoving(ByVal sender As Object, ByVal e As EventArgs)
		Dim virtualLine As VirtualLine = CType(sender, VirtualLine)

		' The clear is sent while the session is being removed; LineCall messages cover every
		' other change.
		SendToClients(ServerMessage.LineClear, virtualLine.GUID.ToString())
	End Sub


	Private Sub VirtualLine_StateChanged(ByVal sender As Object, ByVal e As VirtualLineStateChangeEventArgs)
		Dim virtualLine As VirtualLine = CType(sender, VirtualLine)

		' Idle lines are skipped here, because SessionRemoving has already sent their LineClear.
		If virtualLine.State <> VirtualLine.LineState.idle Then
			SendLineCall(virtualLine, virtualLine.PhonecallSession)
		End If
	End Sub


	Private Sub VirtualDevice_SessionAdded(ByVal sender As Object, ByVal e As EventArgs)
		Dim virtualDevice As VirtualDevice = CType(sender, VirtualDevice)

		SendDeviceCall(virtualDevice)
	End Sub


	Private Sub VirtualDevice_SessionRemoved(ByVal sender As Object, ByVal e As EventArgs)
		Dim virtualDevice As VirtualDevice = CType(sender, VirtualDevice)

		' If other sessions remain, the device shows its next first session; only when none remain
		' are clients told to clear it.
		If virtualDevice.PhonecallSessions.Count > 0 Then
			SendDeviceCall(virtualDevice)
		Else
			SendToClients(ServerMessage.DeviceClear, virtualDevice.GUID.ToString())
		End If
	End Sub


	''' <summary>
	''' Detaches from the lines still in the collection before telling clients to drop every line.
	''' </summary>
	Private Sub _CallProvider_LinesCleared(ByVal sender As Object, ByVal e As EventArgs) Handles _CallProvider.LinesCleared
		For Each line In _CallProvider.Lines.Values
			HandleLine(line, False)
		Next

		SendToClients(ServerMessage.RemoveAllLines)
	End Sub


	''' <summary>
	''' The parameters are wrapped in one ArrayList and sent to each client; a send failure for one
	''' client is logged and the loop moves on to the rest.
	''' </summary>
	Private Sub SendToClients(ByVal message As ServerMessage, ByVal ParamArray params() As Object)
		Dim list As New ArrayList(params)

		For Each client In _Clients
			Try
				Log.WriteVerbose(client.ToString + " - " + message.ToString)
				client.Send(CInt(message), list)
			Catch ex As Exception
				Log.WriteError("Sending to client {0} - {1} - {2}", client.ToString, message.ToString, ex.ToString)
			End Try
		Next
	End Sub


	''' <summary>
	''' Replays the current state to the new connection: each line and its call if any, then each
	''' device with a zero-based index and its call.
	''' </summary>
	Private Sub _Tcp_NewClient(ByVal sender As Object, ByVal e As NewTcpClientEventArgs) Handles _Server.NewClient
		Log.WriteLine("{0} - client connected - {1}", Me.ToString(), e.TcpClient.Client.RemoteEndPoint)

		Dim client As New BBTcpClient(e.TcpClient)
		' The client joins the list before the replay because SendLineCall and SendDeviceCall
		' broadcast through SendToClients; this also resends those call messages to clients
		' already connected.
		_Clients.Add(client)

		AddHandler client.DataReceived, AddressOf Client_DataReceived
		AddHandler client.Disconnected, AddressOf Client_Disconnected

		Dim i As Integer

		For Each virtualLine In _CallProvider.Lines.Values
			Log.WriteVerbose(client.ToString + " - " + ServerMessage.AddLine.ToString)
			' The direct Send reaches only the new client, using the same parameter order as the
			' AddLine broadcast.
			client.Send(CInt(ServerMessage.AddLine), New ArrayList(New Object() {virtualLine.GUID.ToString(), virtualLine.LineNumber, virtualLine.IdleText}))

			If virtualLine.HasSession Then
				SendLineCall(virtualLine, virtualLine.PhonecallSession)
			End If
		Next

		i = 0
		For Each virtualDevice In _CallProvider.Devices.Values
			Log.WriteVerbose(client.ToString + " - " + ServerMessage.AddDevice.ToString)
			client.Send(CInt(ServerMessage.AddDevice), New ArrayList(New Object() {virtualDevice.GUID.ToString(), i, virtualDevice.DeviceTitle.ToString, virtualDevice.ActiveColourFaderClosed.ToArgb}))
			i += 1

			If virtualDevice.PhonecallSessions.Count > 0 Then
				SendDeviceCall(virtualDevice)
			End If
		Next
	End Sub


	''' <summary>
	''' Parameters arrive as strings and are parsed into GUIDs; a missing parameter or malformed
	''' GUID throws and is only logged, so the command is dropped.
	''' </summary>
	Private Sub Client_DataReceived(ByVal sender As Object, ByVal e As BBTcpClientDataReceived)
		Try
			Select Case CType(e.PacketId, ClientMessage)
				Case ClientMessage.DialLine
					_CallProvider.DialLine(New Guid(CStr(e.Parameters(0))), New Guid(CStr(e.Parameters(1))), CStr(e.Parameters(2)), Nothing, Globals.AudioControl.DefaultCodec)
				Case ClientMessage.HangUp
					_CallProvider.DropCallAsync(New Guid(CStr(e.Parameters(0))))
				Case ClientMessage.Hold
					_CallProvider.HoldLineAsync(New Guid(CStr(e.Parameters(0))))
				Case ClientMessage.UnHold
					_CallProvider.UnHold(New Guid(CStr(e.Parameters(0))), New Guid(CStr(e.Parameters(1))))
				Case ClientMessage.Answer
					_CallProvider.Answer(New Guid(CStr(e.Parameters(0))), New Guid(CStr(e.Parameters(1))))
				Case Else
					RemoteInterface.Log.WriteLine("Unknown client command")
			End Select
		Catch ex As Exception
			RemoteInterface.Log.WriteError(ex.ToString)
		End Try

	End Sub


	Private Sub Client_Disconnected(ByVal sender As Object, ByVal e As EventArgs)
		Dim client As BBTcpClient = CType(sender, BBTcpClient)

		Log.WriteLine("{0} - client disconnected", Me.ToString())
		' Removing the client stops further broadcasts to it.
		_Clients.Remove(client)
	End Sub


	''' <summary>
	''' Detaches from every line and device before closing the listener, so no further events are
	''' forwarded.
	''' </summary>
	Protected Overrides Sub CleanUp()
		For Each line In _CallProvider.Lines.Values
			HandleLine(line, False)
		Next
		For Each device As VirtualDevice In _CallProvider.Devices.Values
			HandleDevice(device, False)
		Next
		_Server.Close()
	End Sub

End Class
