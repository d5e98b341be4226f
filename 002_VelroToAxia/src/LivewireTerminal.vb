' Tracks one terminal seen on the network: its hardware id, name, address, listen port, advertised
' source count and the advertisement version last applied. The constructor and UpdateLastContact
' stamp the local contact time, and Lapsed reports the terminal gone once more than 60 seconds
' pass without a new stamp. HasChanged tells a caller when Update is due. Update leaves the
' contact time, Sources and the message fields untouched.
Imports VelroTo.Common
Public Class LivewireTerminal

	Private _hardwareId As UShort
	Private _lastContact As DateTime
	Private _advertismentVersion As UInteger
	Private _ipAddress As System.Net.IPAddress
	Private _portListen As UShort
	Private _terminalName As String
	Private _sourceCount As UShort
	Private _sources As New Dictionary(Of String, LivewireSource)
	''' <summary>
	''' Friend state for other code in the assembly; this class never reads or changes it after
	''' construction.
	''' </summary>
	Friend MessagePackets As New Dictionary(Of String, CMsgPacket)
	Friend MessageTime As DateTime

	Public Sub New(ByVal hardwareId As UShort, ByVal advertismentVersion As UInteger, ByVal ip As System.Net.IPAddress, ByVal portListen As UShort, ByVal terminalName As String, ByVal sourceCount As UShort)
		Me._hardwareId = hardwareId
		_lastContact = Now

		_advertismentVersion = advertismentVersion
		_ipAddress = ip
		Me._portListen = portListen
		_terminalName = terminalName
		Me._sourceCount = sourceCount
	End Sub
	Public Sub UpdateLastContact()

		Me._lastContact = Now
	End Sub

	Public Function Lapsed() As Boolean
		' A warning is logged on every call that finds the terminal lapsed, not only the first.
		' Exactly 60 seconds still counts as alive.
		If System.DateTime.Now - Me._lastContact > TimeSpan.FromSeconds(60) Then
			Log.General.WriteWarning("{0} lapsed - last contact {1:HH:mm:ss.fff}", ToString(), _lastContact)
			Return True
		End If
		Return False
	End Function
	Public Function HasChanged(ByVal advertismentVersion As UInteger) As Boolean
		Return _advertismentVersion <> advertismentVersion
	End Function

	''' <summary>
	''' Returns the live dictionary rather than a copy, so changes through it affect this terminal.
	''' Its count is not tied to SourceCount.
	''' </summary>
	Public ReadOnly Property Sources() As Dictionary(Of String, LivewireSource)
		Get
			Return _sources
		End Get
	End Property

	Public ReadOnly Property SourceCount() As UShort
		Get
			Return _sourceCount
		End Get
	End Property
	Public Sub Update(ByVal advertismentVersion As UInteger, ByVal ip As System.Net.IPAddress, ByVal portListen As UShort, ByVal terminalName As String, ByVal sourceCount As UShort)
		Me._advertismentVersion = advertismentVersion
		Me._ipAddress = ip
		Me._portListen = portListen
		Me._terminalName = terminalName
		Me._sourceCount = sourceCount
	End Sub

	Public ReadOnly Property HardwareId() As UShort
		Get
			Return _hardwareId
		End Get
	End Property

	Public ReadOnly Property TerminalName() As String
		Get
			Return _terminalName
		End Get
	End Property

	Public ReadOnly Property IpAddress() As System.Net.IPAddress
		Get
			Return _ipAddress
		End Get
	End Property
	Public Overrides Function ToString() As String
		Return String.Format("Terminal {0}-{1} ({2})", Me.HardwareId, Me.TerminalName, Me.IpAddress)
	End Function
End Class
