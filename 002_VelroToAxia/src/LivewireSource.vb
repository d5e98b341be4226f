''' <summary>
''' Holds one source advertised by a LivewireTerminal, together with the advertisement version its
''' fields came from. A caller compares an incoming version with HasChanged and, when it differs,
''' overwrites the advertised fields with Update, while the owning terminal stays fixed. Busy packs
''' a fader endpoint into a 64-bit value that BusyFaderAddress unpacks, and zero means free.
''' </summary>
Public Class LivewireSource

	''' <summary>
	''' Back-reference to the owning terminal, set once; ToString reads its id, name and address, so
	''' it must not be Nothing.
	''' </summary>
	Public ReadOnly Terminal As LivewireTerminal
	Private _sourceName As String
	Private _primarySourceId As UInteger
	Private _fast As Byte
	Private _sourceAddress As System.Net.IPAddress
	Private _backfeedAddress As System.Net.IPAddress
	Private _advertismentVersion As UInteger
	Private _busy As ULong
	Public Sub New(ByVal terminal As LivewireTerminal, ByVal advertismentVersion As UInteger, ByVal sourceName As String, ByVal primarySourceId As UInteger, ByVal fast As Byte, ByVal sourceAddress As System.Net.IPAddress, ByVal backfeedAddress As System.Net.IPAddress)
		Me.Terminal = terminal
		_advertismentVersion = advertismentVersion
		_sourceName = sourceName
		_primarySourceId = primarySourceId
		_fast = fast
		_sourceAddress = sourceAddress
		Me._backfeedAddress = backfeedAddress
	End Sub

	''' <summary>
	''' Replaces the advertised fields and the stored version, so a later HasChanged with this same
	''' version returns False.
	''' </summary>
	Public Sub Update(ByVal advertismentVersion As UInteger, ByVal sourceName As String, ByVal primarySourceId As UInteger, ByVal fast As Byte, ByVal sourceAddress As System.Net.IPAddress, ByVal backfeedAddress As System.Net.IPAddress)
		_advertismentVersion = advertismentVersion
		_sourceName = sourceName
		_primarySourceId = primarySourceId
		_fast = fast
		_sourceAddress = sourceAddress
		Me._backfeedAddress = backfeedAddress
	End Sub

	Public Function HasChanged(ByVal advertismentVersion As UInteger) As Boolean
		Return _advertismentVersion <> advertismentVersion
	End Function

	Public ReadOnly Property SourceName() As String
		Get
			Return _sourceName
		End Get
	End Property
	Public Property PrimarySourceId() As UInteger
		Get
			Return _primarySourceId
		End Get
		Set(ByVal value As UInteger)
			_primarySourceId = value
		End Set
	End Property
	Public ReadOnly Property Fast() As Byte
		Get
			Return _fast
		End Get
	End Property
	Public ReadOnly Property SourceAddress() As System.Net.IPAddress
		Get
			Return _sourceAddress
		End Get
	End Property
	Public ReadOnly Property BackfeedAddress() As System.Net.IPAddress
		Get
			Return _backfeedAddress
		End Get
	End Property

	''' <summary>
	''' The source this fader is monitoring... 0= free
	''' </summary>
	Public Property Busy() As ULong
		Get
			Return _busy
		End Get
		Set(ByVal value As ULong)
			_busy = value
		End Set
	End Property

	Public ReadOnly Property BusyFaderAddress() As System.Net.IPEndPoint
		Get
			If Me.Busy > 0 Then
				Dim LivewireBytes As Byte() = BitConverter.GetBytes(Me.Busy)
				Return New System.Net.IPEndPoint(New System.Net.IPAddress(New Byte() {LivewireBytes(1), LivewireBytes(0), LivewireBytes(5), LivewireBytes(4)}), BitConverter.ToUInt16(LivewireBytes, 2))
			Else
				Return Nothing
			End If
		End Get
	End Property
	Public Overrides Function ToString() As String
		' Busy appears as a dash-separated hex dump of its eight bytes, all 00 when free.
		Return String.Format("Source Hardware Id:{0} PsId:{1} - {2}@{3} IP:{4} - Busy:{5}", Me.Terminal.HardwareId, Me.PrimarySourceId, Me.SourceName, Me.Terminal.TerminalName, Me.Terminal.IpAddress, BitConverter.ToString(BitConverter.GetBytes(Me.Busy)))
	End Function
End Class
