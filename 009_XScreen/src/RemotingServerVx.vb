''' <summary>
''' The master's remoting server over a VX: builds CallProviderVx (which connects to the VX and asks
''' for studio and show) and then listens for buddies on port.
''' </summary>
Public Class RemotingServerVx
    Inherits RemotingServer

    Public Sub New(ByVal owner As Form, ByVal port As Integer, ByVal dialResult As CallProvider.DialResultDelegate)
        _CallProvider = New CallProviderVx(owner, dialResult)
        StartServer(port)
    End Sub

End Class
