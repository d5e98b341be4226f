' Stand-in for the PhoneBOX audio engine: codec negotiation. A CodecDefinition is the codec picked
' from an SDP offer (parsed with GarriTor.SDP) together with the offer's RTP endpoint.
Imports GarriTor.SDP

''' <summary>Static RTP/AVP payload types (RFC 3551) the engine can be configured with.</summary>
Public Enum RTPAVPProfile
    PCMU = 0
    PCMA = 8
    G722 = 9
End Enum

<Serializable()>
Public Class CodecDefinition

    Public Enum Codecs
        G711
        PCMA
        PCMU
        G722
        L168000
        L1632000
        L1644000
        L1648000
        L1688200
        DTMF
        NonImplementedCodec
    End Enum

    Private ReadOnly _Encoding As String

    ''' <param name="encoding">The encoding as an rtpmap writes it, e.g. "PCMA/8000".</param>
    Public Sub New(codec As Codecs, encoding As String, connectionEndpoint As IPEndPoint)
        Me.Codec = codec
        _Encoding = encoding
        Me.ConnectionEndpoint = connectionEndpoint
    End Sub

    ''' <summary>The codec; A-law and u-law both report G711 (the list of supported codecs names them apart).</summary>
    Public ReadOnly Property Codec As Codecs
    Public ReadOnly Property ConnectionEndpoint As IPEndPoint

    Public Function GetCodec() As String
        Return _Encoding
    End Function

    ''' <summary>The codec of a payload type the engine is configured with, at the given endpoint.</summary>
    Friend Shared Function FromPayload(payloadType As Integer, endpoint As IPEndPoint) As CodecDefinition
        Dim encoding As String = StaticEncoding(payloadType)
        If encoding Is Nothing Then Return New CodecDefinition(Codecs.NonImplementedCodec, "payload " & payloadType, endpoint)
        Return New CodecDefinition(Reported(FromEncoding(encoding)), encoding, endpoint)
    End Function

    ''' <summary>
    ''' Parses the SDP body and takes the first codec of supported (in that order of preference) that
    ''' the audio media offers, with the media's connection address and port. With none in common the
    ''' result is DTMF when the offer holds only telephone-event, otherwise NonImplementedCodec.
    ''' </summary>
    Friend Shared Function BestFit(sdpBody As String, supported As List(Of Codecs)) As CodecDefinition
        Dim message As New SDPMessage()
        message.Parse(If(sdpBody, String.Empty))
        Dim media As SDPMedia = message.FindMedia("audio")
        If media Is Nothing Then Throw New FormatException("The SDP body has no audio media")
        Dim address As String = If(ConnectionAddress(media.SubFields), ConnectionAddress(message.Fields))
        If address Is Nothing Then Throw New FormatException("The SDP body has no connection address")
        Dim endpoint As New IPEndPoint(IPAddress.Parse(address), CInt(media.Port.Split("/"c)(0)))

        Dim offered As New List(Of KeyValuePair(Of Codecs, String))
        For Each format As String In media.MediaFormats
            Dim encoding As String = Nothing
            Dim payloadType As Integer
            If Integer.TryParse(format, payloadType) Then encoding = StaticEncoding(payloadType)
            Dim rtpmap As SDPAttribute = media.FindRtpMap(format)
            If rtpmap IsNot Nothing AndAlso rtpmap.KeyValueList.Count > 0 Then encoding = rtpmap.KeyValueList(0).Key.Trim()
            If encoding IsNot Nothing Then offered.Add(New KeyValuePair(Of Codecs, String)(FromEncoding(encoding), encoding))
        Next

        For Each wanted As Codecs In supported
            For Each offer In offered
                If offer.Key = wanted Then Return New CodecDefinition(Reported(offer.Key), offer.Value, endpoint)
            Next
        Next
        If offered.Count > 0 AndAlso offered.TrueForAll(Function(o) o.Key = Codecs.DTMF) Then Return New CodecDefinition(Codecs.DTMF, offered(0).Value, endpoint)
        Return New CodecDefinition(Codecs.NonImplementedCodec, String.Join(", ", offered.Select(Function(o) o.Value)), endpoint)
    End Function

    Private Shared Function ConnectionAddress(fields As List(Of BaseField)) As String
        For Each field As BaseField In fields
            If TypeOf field Is SDPConnection Then Return DirectCast(field, SDPConnection).Address.Split("/"c)(0)
        Next
        Return Nothing
    End Function

    Private Shared Function Reported(codec As Codecs) As Codecs
        If codec = Codecs.PCMA OrElse codec = Codecs.PCMU Then Return Codecs.G711
        Return codec
    End Function

    Private Shared Function StaticEncoding(payloadType As Integer) As String
        Select Case payloadType
            Case 0 : Return "PCMU/8000"
            Case 8 : Return "PCMA/8000"
            Case 9 : Return "G722/8000"
        End Select
        Return Nothing
    End Function

    Private Shared Function FromEncoding(encoding As String) As Codecs
        Dim parts As String() = encoding.ToUpperInvariant().Split("/"c)
        Select Case parts(0)
            Case "PCMA" : Return Codecs.PCMA
            Case "PCMU" : Return Codecs.PCMU
            Case "G722" : Return Codecs.G722
            Case "TELEPHONE-EVENT" : Return Codecs.DTMF
            Case "L16"
                Select Case If(parts.Length > 1, parts(1), String.Empty)
                    Case "8000" : Return Codecs.L168000
                    Case "32000" : Return Codecs.L1632000
                    Case "44100" : Return Codecs.L1644000
                    Case "48000" : Return Codecs.L1648000
                    Case "88200" : Return Codecs.L1688200
                End Select
        End Select
        Return Codecs.NonImplementedCodec
    End Function
End Class
