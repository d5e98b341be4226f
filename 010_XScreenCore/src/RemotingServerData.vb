Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels.Tcp
Imports VelroTo
Imports XScreen.Core.Data

Public Class RemotingServerData
    Private _TCPChannel As TcpChannel

    Public Sub New()
        ' Registers ClientData as one shared instance at URI ClientData, reached through the
        ' channel that InitStandardRemoting creates.
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(ClientData), "ClientData", WellKnownObjectMode.Singleton)
    End Sub


    Public Sub InitStandardRemoting()
        ' Every channel registered in the process is removed, not only one created here, before
        ' the new channel is registered.
        While ChannelServices.RegisteredChannels.Length > 0
            Common.Log.General.WriteLine("Unregistering expected registed channels - {0}", ChannelServices.RegisteredChannels(0).ChannelName)
            ChannelServices.UnregisterChannel(ChannelServices.RegisteredChannels(0))
        End While

        Dim objClientFormatter As New BinaryClientFormatterSinkProvider
        Dim objServerFormatter As New BinaryServerFormatterSinkProvider

        ' The Low level limits which types the server formatter will deserialize from incoming
        ' calls.
        objServerFormatter.TypeFilterLevel = TypeFilterLevel.Low

        Dim objHash As New Hashtable
        ' This port matches the one RemotingClientData connects to.
        objHash.Add("port", 3006)
        _TCPChannel = New TcpChannel(objHash, objClientFormatter, objServerFormatter)
        ChannelServices.RegisterChannel(_TCPChannel, False)
    End Sub
End Class
