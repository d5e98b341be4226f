''' <summary>
''' Event data pairing a provider string with an accept-calls flag; both are set once in the
''' constructor and exposed only through read-only properties.
''' </summary>
<Serializable()> Public Class AcceptCallsChangedEventArgs
    Inherits EventArgs

    Private _Provider As String
    Private _AcceptCalls As Boolean

    Public Sub New(ByVal provider As String, ByVal acceptCalls As Boolean)
        _Provider = provider
        _AcceptCalls = acceptCalls
    End Sub

    Public ReadOnly Property Provider() As String
        Get
            Return _Provider
        End Get
    End Property

    Public ReadOnly Property AcceptCalls() As Boolean
        Get
            Return _AcceptCalls
        End Get
    End Property

End Class
