''' <summary>
''' One call-provider service of the master (an Nx or VX connection): the lines it serves, from
''' FirstLineNumber to LastLineNumber inclusive, whether it accepts calls, and how to drop one
''' of its calls. SipStatus is the service's connection state as the lines show it.
''' </summary>
Public MustInherit Class Service

    Public Enum SipStatus
        disconnected
        connecting
        registered
        noRegister
        Ready = registered
        LineIdle = Ready
    End Enum

    Public Property ProfileName() As String
    Public Overridable Property AcceptCalls() As Boolean
    Public Property FirstLineNumber() As Integer
    Public Property LastLineNumber() As Integer

    Public MustOverride Sub Drop(ByVal session As PhonecallSession)

End Class
