Public Class UADataReceivedEventArgs
    Inherits EventArgs

    Public ReadOnly Property Data As String
    Public ReadOnly Property EndPoint As IPEndPoint

    Public Sub New(data As String, endPoint As IPEndPoint)
        Me.Data = data
        Me.EndPoint = endPoint
    End Sub
End Class

Public Class RequestReceivedEventArgs
    Inherits EventArgs

    Public ReadOnly Property Request As SIPRequest
    Public ReadOnly Property EndPoint As IPEndPoint

    Public Sub New(request As SIPRequest, endPoint As IPEndPoint)
        Me.Request = request
        Me.EndPoint = endPoint
    End Sub
End Class

Public Class ResponseReceivedEventArgs
    Inherits EventArgs

    Public ReadOnly Property Response As SIPResponse
    Public ReadOnly Property Transaction As SIPTransaction

    Public Sub New(response As SIPResponse, transaction As SIPTransaction)
        Me.Response = response
        Me.Transaction = transaction
    End Sub
End Class

''' <summary>An offer (re-INVITE) for the handlers to accept or refuse; accepted unless one sets Accept to no.</summary>
Public Class OfferingEventArgs
    Inherits EventArgs

    Public Enum AcceptType
        yes
        no
    End Enum

    Public Property Accept As AcceptType = AcceptType.yes
    Public ReadOnly Property Request As SIPRequest

    Public Sub New(request As SIPRequest)
        Me.Request = request
    End Sub
End Class

''' <summary>A changed session description; serializable because it travels in remoting commands.</summary>
<Serializable()>
Public Class SDPBodyEventArgs
    Inherits EventArgs

    Public ReadOnly Property SDPBody As String

    Public Sub New(body As String)
        SDPBody = body
    End Sub
End Class
