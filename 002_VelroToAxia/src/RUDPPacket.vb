''' <summary>
''' Parses and builds a packet with a fixed 16-byte header followed by a raw payload. The header
''' holds four single bytes, a 32-bit message id, a 16-bit result port, a 16-bit lock id and a
''' 32-bit lock tid, with the multi-byte fields big-endian. The byte-array constructor reads the
''' header and keeps the remainder as Data. The field constructor plus ToBytes write the same layout
''' in the same order, so the two round-trip. The shared helpers swap bytes by reversing
''' BitConverter's host-order output.
''' </summary>
Friend Class RUDPPacket

	Private _layer As Byte
	Private _messageType As Byte
	Private _payload As Byte
	Private _version As Byte
	Private _messageTid As UInt32
	Private _resultPort As UInt16
	Private _lockId As UInt16
	Private _lockTid As UInt32
	Private _data As Byte()

	Public Sub New(ByVal bytes As Byte())


		' Input shorter than 16 bytes raises an exception from the reader or from BitConverter.
		' Anything past the header, even zero bytes, becomes Data.
		Using memStream As New System.IO.MemoryStream(bytes)
			Using bin As New System.IO.BinaryReader(memStream)
				_layer = bin.ReadByte()
				_messageType = bin.ReadByte()
				_payload = bin.ReadByte()
				_version = bin.ReadByte()
				_messageTid = ReadUInt32(bin)
				_resultPort = ReadUInt16(bin)
				_lockId = ReadUInt16(bin)
				_lockTid = ReadUInt32(bin)

				' Read what's left
				_data = bin.ReadBytes(CInt(memStream.Length - memStream.Position))
			End Using
		End Using
	End Sub
	Public Sub New(ByVal layer As Byte, ByVal messageType As Byte, ByVal payload As Byte, ByVal version As Byte, ByVal messageTid As UInt32, ByVal resultPort As UInt16, ByVal lockId As UInt16, ByVal lockTid As UInt32, ByVal data As Byte())
		_layer = layer
		_messageType = messageType
		_payload = payload
		Me._version = version
		_messageTid = messageTid
		_resultPort = resultPort
		_lockId = lockId
		_lockTid = lockTid
		Me._data = data
	End Sub


	Public Overrides Function ToString() As String
		Return String.Format("RUDP MsgId:{0}", _messageTid)
	End Function
	Public Function ToBytes() As Byte()
		Using memStream As New System.IO.MemoryStream
			Using bin As New System.IO.BinaryWriter(memStream)

				bin.Write(_layer)
				bin.Write(_messageType)
				bin.Write(_payload)
				bin.Write(_version)
				WriteUInt32(bin, _messageTid)
				WriteUInt16(bin, _resultPort)
				WriteUInt16(bin, _lockId)
				WriteUInt32(bin, _lockTid)
				' The payload is written unchanged after the header; a Nothing Data makes this
				' write throw.
				bin.Write(Data)


				Return memStream.ToArray()
			End Using
		End Using
	End Function
	Public ReadOnly Property Data() As Byte()
		Get
			Return _data
		End Get
	End Property
	''' <summary>
	''' Example: bytes 12 34 are reversed to 34 12, which BitConverter on a little-endian host reads
	''' as &amp;H1234 = 4660, the big-endian value.
	''' </summary>
	Protected Shared Function ReadUInt16(ByVal bin As System.IO.BinaryReader) As UInt16
		Dim bytes() As Byte = bin.ReadBytes(2)
		System.Array.Reverse(bytes)
		Return System.BitConverter.ToUInt16(bytes, 0)
	End Function

	Protected Shared Function ReadUInt32(ByVal bin As System.IO.BinaryReader) As UInt32
		Dim bytes() As Byte = bin.ReadBytes(4)
		System.Array.Reverse(bytes)
		Return System.BitConverter.ToUInt32(bytes, 0)
	End Function

	Protected Shared Function ReadUInt64(ByVal bin As System.IO.BinaryReader) As UInt64
		Dim bytes() As Byte = bin.ReadBytes(8)
		System.Array.Reverse(bytes)
		Return System.BitConverter.ToUInt64(bytes, 0)
	End Function

	Private Shared Sub WriteUInt16(ByVal bin As System.IO.BinaryWriter, ByVal value As UInt16)
		Dim bytes() As Byte = System.BitConverter.GetBytes(value)
		System.Array.Reverse(bytes)
		bin.Write(bytes)
	End Sub

	Private Shared Sub WriteUInt32(ByVal bin As System.IO.BinaryWriter, ByVal value As UInt32)
		Dim bytes() As Byte = System.BitConverter.GetBytes(value)
		System.Array.Reverse(bytes)
		bin.Write(bytes)
	End Sub
End Class
