Imports System.IO
Imports System.Text

Friend Class CMsgPacket

    ''' <summary>
    ''' Preamble bytes to all CMgsPackets
    ''' </summary>
    Private Shared ReadOnly Preamble As String = System.Text.Encoding.Default.GetString(New Byte() {&HFF, &HFF, &HFF, &HFF})

    ''' <summary>
    ''' Preamble bytes to all Heartbeat CMsgPackets
    ''' </summary>
    Private Shared ReadOnly HeartbeatPreamble As String = System.Text.Encoding.Default.GetString(New Byte() {&HFF, &HFF, &HFF, &HFE})

    Public ReadOnly Key As String

    ''' <summary>
    ''' Stores nested CMsgPackets
    ''' </summary>
    Public ReadOnly Data As New Dictionary(Of String, CMsgPacket)

    Public ReadOnly Values As New Dictionary(Of String, Object)

    ''' <summary>
    ''' Child class only
    ''' </summary>
    Protected Sub New(ByVal bin As BinaryReader)
        ' Wire layout: 4-byte key, 2-byte big-endian entry count, then for each entry a 4-byte
        ' name, a 1-byte type tag and its payload.
        Key = ReadKey(bin)
        Dim count As UInt16 = ReadLength(bin)
        ' With a count of 0, count - 1 widens to Integer -1, so the loop body does not run.
        For n As Integer = 0 To count - 1
            Dim type As DataTypes
            Dim name As String = ReadKey(bin)
            type = CType(bin.ReadByte, DataTypes)
            ' This steps back over the peeked type byte so ReadData reads it again. The stream
            ' must be seekable, as the MemoryStream from GetCMsg is.
            bin.BaseStream.Position -= 1

            Select Case type
                Case DataTypes.CMsgPacket
                    ' For a nested packet ReadData returns only its 2-byte length. The payload
                    ' bytes are read here and parsed recursively.
                    Dim length As UInt16 = CUShort(ReadData(bin))
                    Dim subBytes() As Byte = bin.ReadBytes(length)
                    Dim subCMsg As CMsgPacket = CMsgPacket.GetCMsg(subBytes)
                    ' Nested packets go into both Data and Values. A repeated name makes
                    ' Dictionary.Add throw ArgumentException.
                    Data.Add(name, subCMsg)
                    Values.Add(name, subCMsg)

                Case DataTypes.NullByte
                    'Do nothing
                    ReadData(bin)

                Case Else
                    Values.Add(name, ReadData(bin))
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Parent class only
    ''' </summary>
    Public Sub New(ByVal id As String)
        Key = id
    End Sub

    Public Shared Function GetCMsg(ByVal bytes() As Byte) As CMsgPacket
        Using ms As New MemoryStream(bytes)
            Using bin As New BinaryReader(ms)
                Return New CMsgPacket(bin)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Gets four bytes to create a 4 character string.
    ''' Do not manually terminate the string (with char(0))
    ''' </summary>
    Protected Shared Function ReadKey(ByVal bin As BinaryReader) As String
        ' At end of stream ReadBytes returns fewer than 4 bytes without throwing, which gives a
        ' shorter key.
        Dim byteArray() As Byte = bin.ReadBytes(4)
        Return System.Text.Encoding.Default.GetString(byteArray)
    End Function

    ''' <summary>
    ''' Reads the type of data present, and reads the correct byte length to retrieve it.
    ''' Byte length determined ol the data type.
    ''' Retains order of bytes for multibyte data types.
    ''' </summary>
    Friend Shared Function ReadData(ByVal bin As BinaryReader) As Object
        Dim type As DataTypes = CType(bin.ReadByte, DataTypes)
        Select Case type
            Case DataTypes.NullByte
                Return Nothing

            Case DataTypes.Byte
                Return bin.ReadByte

            Case DataTypes.UInt32
                Return ReadUInt32(bin)

            Case DataTypes.String
                Dim length As UInt16 = ReadLength(bin)
                Dim byteArray() As Byte = bin.ReadBytes(length)
                Return System.Text.Encoding.Default.GetString(byteArray)

            Case DataTypes.Bytes
                Dim length As UInt16 = ReadLength(bin)
                Return bin.ReadBytes(length)

            Case DataTypes.UInt16
                Return ReadLength(bin)

            ' This returns only the length; the caller reads the nested bytes.
            Case DataTypes.CMsgPacket
                Return ReadLength(bin)

            Case DataTypes.UInt64
                Return ReadUInt64(bin)

            Case Else
                Throw New NotSupportedException(String.Format("Data type '{0}' not known", type))
        End Select
    End Function

    ''' <summary>
    ''' Reads 2 bytes, reverses the order and returns
    ''' </summary>
    Protected Shared Function ReadLength(ByVal bin As BinaryReader) As UInt16
        Dim byteLen() As Byte = bin.ReadBytes(2)
        ' Wire order is big-endian, and reversing assumes BitConverter is little-endian. Example:
        ' bytes 00 05 give 5.
        Array.Reverse(byteLen)
        Return BitConverter.ToUInt16(byteLen, 0)
    End Function

    Protected Shared Function ReadUInt32(ByVal bin As BinaryReader) As UInt32
        Dim byteArray() As Byte = bin.ReadBytes(4)
        Array.Reverse(byteArray)
        Return BitConverter.ToUInt32(byteArray, 0)
    End Function

    Protected Shared Function ReadUInt64(ByVal bin As BinaryReader) As UInt64
        Dim byteArray() As Byte = bin.ReadBytes(8)
        Array.Reverse(byteArray)
        Return BitConverter.ToUInt64(byteArray, 0)
    End Function

    Protected Shared Sub Write(ByVal bin As BinaryWriter, ByVal value As UInt16)
        Dim byteArray() As Byte = BitConverter.GetBytes(value)
        Array.Reverse(byteArray)
        bin.Write(byteArray)
    End Sub

    Protected Shared Sub Write(ByVal bin As BinaryWriter, ByVal value As UInt32)
        Dim byteArray() As Byte = BitConverter.GetBytes(value)
        Array.Reverse(byteArray)
        bin.Write(byteArray)
    End Sub

    Protected Shared Sub Write(ByVal bin As BinaryWriter, ByVal value As UInt64)
        Dim byteArray() As Byte = BitConverter.GetBytes(value)
        Array.Reverse(byteArray)
        bin.Write(byteArray)
    End Sub

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        For Each p As KeyValuePair(Of String, Object) In Values
            If p.Value Is Nothing Then
                sb.AppendFormat("    {0}=NULL, ", p.Key)
            ElseIf TypeOf p.Value Is CMsgPacket Then
                sb.AppendFormat("<{0}={1}>, ", p.Key, p.Value)

            ElseIf TypeOf p.Value Is Byte() Then
                Dim bytes() As Byte = DirectCast(p.Value, Byte())
                sb.AppendFormat("{0}={1}({2}({3})), ", p.Key, BitConverter.ToString(bytes), bytes.GetType.ToString, bytes.Length)

            Else
                sb.AppendFormat("{0}={1}({2}), ", p.Key, p.Value, p.Value.GetType.ToString)

            End If

        Next
        ' TrimEnd removes every trailing comma and space, which drops the final separator.
        Return String.Format("CMsg ID={0}, {1}", Key, sb.ToString.TrimEnd(", ".ToCharArray))
    End Function

    Public Function ToBytes() As Byte()
        Using ms As New MemoryStream
            Using bin As New BinaryWriter(ms)
                ' The key is written as raw bytes with no length, so it must encode to exactly 4
                ' bytes for ReadKey to parse it back.
                bin.Write(System.Text.Encoding.Default.GetBytes(Key))

                ' CUShort throws OverflowException above 65535 entries.
                Dim length As UInt16 = CUShort(Values.Count)
                Write(bin, length)

                For Each kvp As KeyValuePair(Of String, Object) In Values
                    bin.Write(System.Text.Encoding.Default.GetBytes(kvp.Key))
                    Write(bin, kvp.Value)
                Next

                Return ms.ToArray
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Write a value to the BinaryWriter, determining the appropriate DataType
    ''' type of data stream and returning the correct length of array.
    ''' </summary>
    Friend Shared Sub Write(ByVal bin As BinaryWriter, ByVal value As Object)
        If value Is Nothing Then
            bin.Write(CByte(DataTypes.NullByte))
            'Do nothing more

        ElseIf TypeOf value Is Byte Then
            bin.Write(CByte(DataTypes.Byte))
            bin.Write(CByte(value))

        ElseIf TypeOf value Is UInt16 Then
            bin.Write(CByte(DataTypes.UInt16))
            ' The UShort argument selects the UInt16 overload, not this Object one.
            Write(bin, CUShort(value))

        ElseIf TypeOf value Is UInt32 Then
            bin.Write(CByte(DataTypes.UInt32))
            Write(bin, CUInt(value))

        ElseIf TypeOf value Is UInt64 Then
            bin.Write(CByte(DataTypes.UInt64))
            Write(bin, CULng(value))

        ElseIf TypeOf value Is String Then
            bin.Write(CByte(DataTypes.String))
            Dim s As String = CStr(value)
            ' The prefix is the encoded byte count. Above 65535 bytes, CUShort throws
            ' OverflowException.
            Dim strBytes() As Byte = System.Text.Encoding.Default.GetBytes(s)
            Dim length As UInt16 = CUShort(strBytes.Length)
            Write(bin, length)
            bin.Write(strBytes)

        ElseIf TypeOf value Is Byte() Then
            bin.Write(CByte(DataTypes.Bytes))
            Dim bytes() As Byte = DirectCast(value, Byte())
            Dim len As UInt16 = CUShort(bytes.Length)
            Write(bin, len)
            bin.Write(bytes)

        ElseIf TypeOf value Is CMsgPacket Then
            bin.Write(CByte(DataTypes.CMsgPacket))
            Dim bytes() As Byte = CType(value, CMsgPacket).ToBytes
            ' A nested packet larger than 65535 bytes throws OverflowException here.
            Dim len As UInt16 = CUShort(bytes.Length)
            Write(bin, len)
            bin.Write(bytes)

        Else
            ' Only these exact types are accepted; a boxed Integer or Long, for example, ends up
            ' here.
            Throw New NotSupportedException(String.Format("Data type '{0}' not known", value.GetType))
        End If
    End Sub

    ''' <summary>
    ''' These values are the wire tags. Tags 4 and 5 have no member, so ReadData throws
    ''' NotSupportedException for them.
    ''' </summary>
    Public Enum DataTypes As Byte
        NullByte = 0
        'value=Nothing

        UInt32 = 1
        '4 bytes following = UInt32 value

        [String] = 2
        '2 bytes following data length (named), String in bytes following length.
        'Empty sring S#=0

        Bytes = 3
        '2 bytes following data length, array of bytes following

        CMsgPacket = 6
        'Will be 2 bytes following of length of data to follow, and then the data of that length

        [Byte] = 7
        'value=Byte

        UInt16 = 8
        '2 bytes following = UInt16 value

        UInt64 = 9

    End Enum

End Class
