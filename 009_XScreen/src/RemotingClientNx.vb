' A remoting client whose factory override makes the base class build a CallProviderClientNx, so
' each connection gets the Nx handset behaviour.
Imports System.Windows.Forms
Imports XScreen.Core

Public Class RemotingClientNx
    Inherits RemotingClient


    Public Sub New(ByVal owner As Form, ByVal server As String, ByVal port As Integer, ByVal dialResult As CallProvider.DialResultDelegate)
        MyBase.New(owner, server, port, dialResult)

    End Sub

    Protected Overloads Overrides Function CreateCallProviderClient(ByVal owner As System.Windows.Forms.Form, ByVal client As XScreen.Core.BinaryClient, ByVal dialResult As CallProvider.DialResultDelegate, ByVal version As System.Version) As CallProviderClient
        ' The provider is given this application's own assembly version, not the version passed
        ' in.
        Return New CallProviderClientNx(owner, client, dialResult, My.Application.Info.Version)
    End Function

End Class
