Imports XScreen.Core.Data
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Channels

Public Class RemotingClientData
    Private _ClientData As IClientData

    Public Sub New(ByVal serverName As String)
        ' Activator.GetObject only builds a proxy for the ClientData singleton on port 3006; no
        ' connection is made until the first call through CoreClientData.
        _ClientData = CType(Activator.GetObject(GetType(IClientData), String.Format("tcp://{0}:{1}/ClientData", serverName, 3006)), IClientData)

    End Sub

    Public ReadOnly Property CoreClientData() As IClientData
        Get
            Return _ClientData
        End Get
    End Property

End Class
