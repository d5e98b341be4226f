''' <summary>
''' One header field "Name: Value" of a SIP message (RFC 3261 §7.3). Typed headers keep the raw
''' value text and read their parts from it.
''' </summary>
Public MustInherit Class SIPHeader
    Public ReadOnly Property Name As String
    Public Property Value As String

    Protected Sub New(name As String, value As String)
        Me.Name = name
        Me.Value = value
    End Sub

    Public Overrides Function ToString() As String
        Return Name & ": " & Value
    End Function

    ''' <summary>Makes the typed header for a header name: Via, From/To/Contact, CSeq, or a standard one.</summary>
    Friend Shared Function Create(name As String, value As String) As SIPHeader
        Select Case name.ToLowerInvariant()
            Case "via" : Return New SIPViaHeader(value)
            Case "from", "to", "contact" : Return New SIPAddressHeader(name, value)
            Case "cseq" : Return New SIPCSeqHeader(value)
            Case Else : Return New SIPStandardHeader(name, value)
        End Select
    End Function

    ''' <summary>The value of ";key=value" in parameter text, "" for a bare ";key", Nothing if absent.</summary>
    Friend Shared Function GetParameter(parameterText As String, key As String) As String
        For Each part In parameterText.Split(";"c).Skip(1)
            Dim pair = part.Split(New Char() {"="c}, 2)
            If String.Equals(pair(0).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return If(pair.Length > 1, pair(1).Trim(), "")
        Next
        Return Nothing
    End Function
End Class

Public Class SIPStandardHeader
    Inherits SIPHeader

    Public Sub New(name As String, value As String)
        MyBase.New(name, value)
    End Sub
End Class

''' <summary>Via: "SIP/2.0/UDP host:port;branch=...;rport" (RFC 3261 §20.42).</summary>
Public Class SIPViaHeader
    Inherits SIPHeader

    ''' <summary>RFC 3261 branches start with this cookie (§8.1.1.7).</summary>
    Friend Const MagicCookie As String = "z9hG4bK"

    Friend Sub New(value As String)
        MyBase.New("Via", value)
    End Sub

    ''' <summary>A Via for a new client transaction: sent-by is our endpoint, with a fresh branch.</summary>
    Friend Sub New(protocol As SIPTransport.TransportProtocol, sentBy As IPEndPoint, rport As Boolean)
        MyBase.New("Via", String.Format("SIP/2.0/{0} {1};branch={2}{3}", protocol, sentBy, MagicCookie & Guid.NewGuid().ToString("N"), If(rport, ";rport", "")))
    End Sub

    Public ReadOnly Property Branch As String
        Get
            Return GetParameter(Value, "branch")
        End Get
    End Property

    Public ReadOnly Property IsBranchMagic As Boolean
        Get
            Return Branch IsNot Nothing AndAlso Branch.StartsWith(MagicCookie, StringComparison.Ordinal)
        End Get
    End Property

    ''' <summary>The sent-by host and port (port 5060 when absent); a host name gives IPAddress.None.</summary>
    Public ReadOnly Property EndPoint As IPEndPoint
        Get
            Dim sentBy = Value.Split(";"c)(0).Trim()
            sentBy = sentBy.Substring(sentBy.LastIndexOfAny(New Char() {" "c, ControlChars.Tab}) + 1)
            Dim host = sentBy, port = 5060
            Dim colon = sentBy.LastIndexOf(":"c)
            If colon > sentBy.LastIndexOf("]"c) Then
                host = sentBy.Substring(0, colon)
                port = CInt(sentBy.Substring(colon + 1))
            End If
            Dim address As IPAddress = Nothing
            If Not IPAddress.TryParse(host.Trim("["c, "]"c), address) Then address = IPAddress.None
            Return New IPEndPoint(address, port)
        End Get
    End Property
End Class

''' <summary>From, To and Contact: "display" &lt;uri&gt;;tag=... or a bare uri;params (RFC 3261 §20.10, 20.20, 20.39).</summary>
Public Class SIPAddressHeader
    Inherits SIPHeader

    Public Sub New(name As String, value As String)
        MyBase.New(name, value)
    End Sub

    Public ReadOnly Property Uri As String
        Get
            Dim open = Value.IndexOf("<"c)
            If open >= 0 Then Return Value.Substring(open + 1, Value.IndexOf(">"c, open) - open - 1)
            Return Value.Split(";"c)(0).Trim()
        End Get
    End Property

    ''' <summary>The tag parameter; setting it replaces the old one, and Nothing or "" removes it.</summary>
    Public Property Tag As String
        Get
            Return GetParameter(ParameterText, "tag")
        End Get
        Set(newTag As String)
            Dim params = ParameterText
            Dim kept = params.Split(";"c).Skip(1).Where(Function(p) Not p.Trim().StartsWith("tag=", StringComparison.OrdinalIgnoreCase))
            Value = Value.Substring(0, Value.Length - params.Length) & String.Concat(kept.Select(Function(p) ";" & p)) & If(String.IsNullOrEmpty(newTag), "", ";tag=" & newTag)
        End Set
    End Property

    ''' <summary>The header parameters: after the closing "&gt;", or after the uri when there are no brackets.</summary>
    Private ReadOnly Property ParameterText As String
        Get
            Dim close = Value.IndexOf(">"c)
            If close >= 0 Then Return Value.Substring(close + 1)
            Dim semicolon = Value.IndexOf(";"c)
            Return If(semicolon >= 0, Value.Substring(semicolon), "")
        End Get
    End Property
End Class

''' <summary>CSeq: "sequence METHOD" (RFC 3261 §20.16).</summary>
Public Class SIPCSeqHeader
    Inherits SIPHeader

    Public Sub New(value As String)
        MyBase.New("CSeq", value)
    End Sub

    Public ReadOnly Property Sequence As Integer
        Get
            Return CInt(Parts(0))
        End Get
    End Property

    Public ReadOnly Property Method As String
        Get
            Return Parts(1)
        End Get
    End Property

    Private Function Parts() As String()
        Return Value.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
    End Function
End Class
