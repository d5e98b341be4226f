Imports VelroTo.Common

''' <summary>A SIP user agent on one local UDP port; Log is the switch of the whole SIP stack.</summary>
Public Class SIPClient
    Public Shared Log As New SwitchLog("SIP", "SIP stack", TraceLevel.Info, Nothing)

    Private ReadOnly _transactionLayer As SIPTransactionLayer

    Public Sub New(port As Integer)
        _transactionLayer = New SIPTransactionLayer(port)
    End Sub

    Public Sub Close()
        _transactionLayer.Close()
    End Sub
End Class
