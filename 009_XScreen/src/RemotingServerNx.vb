''' <summary>
''' The master's remoting server over an Nx: builds CallProviderNx (which connects to the Nx and asks
''' for show and director) and then listens for buddies on port.
''' </summary>
Public Class RemotingServerNx
    Inherits RemotingServer

    Public Sub New(ByVal owner As Form, ByVal port As Integer, ByVal dialResult As CallProvider.DialResultDelegate)
        _CallProvider = New CallProviderNx(owner, dialResult)
        StartServer(port)
    End Sub

End Class
