''' <summary>
''' Each handset owns its own vSetVXConnection, so every handset can select a different studio on
''' the VX independently.
''' </summary>
Public Class vSetClientVX
    Inherits vSetClient

    Private Property VXConnector As vSetVXConnection

    Public Sub New(ByVal parent As vSetListener, ByVal ipAddressOfDevice As String, ByVal ipAddressOfClient As String, ByVal ipAddressOfVX As String)
        MyBase.New(parent, ipAddressOfDevice, ipAddressOfClient, ipAddressOfVX)
        VXConnector = New vSetVXConnection
        AddHandler VXConnector.OnSendCommandToVSET, AddressOf SendCommandToVSET
        AddHandler VXConnector.OnLineStateChanged, AddressOf LineStateChanged
    End Sub

    Public Overrides Sub SendCommandToServer(sender As vSetClient, ByVal commandRequest As String, waitFor As Integer)
        LogInfo.WriteLine(String.Format("CONNECTED client {0}-{1} command forwarded to VX '{2}'", IPAddressOfDevice, IPAddressOfClient, commandRequest))
        VXConnector.Send(Me, commandRequest, waitFor)
    End Sub

    Public Sub LineCommand(ByVal command As LineCommandType, ByVal line As Core.VirtualLine)
        LineCommand(command, line, "")
    End Sub

    Public Sub LineCommand(ByVal command As LineCommandType, ByVal line As Core.VirtualLine, ByVal callerID As String)
        VXConnector.LineCommand(command, line, IPAddressOfDevice, callerID)
        Select Case command
            Case LineCommandType.OnUnHold
                ' Taking a line off hold puts it on this handset, so it is recorded as seized at
                ' once instead of waiting for the studio's line state event.
                SeizedLineNumber = line.LineNumber
            Case Else
        End Select
    End Sub

    Private Sub LineStateChanged(ByVal sender As Object, ByVal e As VelroTo.VX.VxStudioLineStateChangedEventArgs)
        Dim studio As VelroTo.VX.VxStudio = CType(sender, VelroTo.VX.VxStudio)
        ' Only events from a studio whose Description equals this handset's device address change
        ' this client's seized line.
        If studio.Description = IPAddressOfDevice Then
            Select Case e.LineState
                Case VelroTo.VX.VxStudioLineStateChangedEventArgs.VxLineState.Seized
                    SeizedLineNumber = e.Line
                    ClearSeizedLinesOnOtherVsets()
                Case VelroTo.VX.VxStudioLineStateChangedEventArgs.VxLineState.Idle
                    ' -1 means no line is seized; GetClientBySeizedLineNumber relies on this
                    ' value.
                    SeizedLineNumber = -1
                Case VelroTo.VX.VxStudioLineStateChangedEventArgs.VxLineState.OnHold
                    SeizedLineNumber = e.Line
                    ClearSeizedLinesOnOtherVsets()
                Case VelroTo.VX.VxStudioLineStateChangedEventArgs.VxLineState.Complete
                    SeizedLineNumber = -1
            End Select
            RaiseEvent OnLineStateChanged(Me, e)
        End If
    End Sub

    'when we seize a breakout box line it is nice to clear the seized line on handsets that are not the one we seized it on.
    'the reason for this is that when we seize a breakout box line, we should allow all handsets to be able to seize that line.
    Private Sub ClearSeizedLinesOnOtherVsets()
        ' Every connected client except this one, matched by Key(), loses its seized line number,
        ' so only this handset keeps the line.
        For Each client As KeyValuePair(Of String, vSetClient) In Parent.listOfClientsConnected
            If client.Key = Key() Then
                'do nothing
            Else
                client.Value.SeizedLineNumber = -1
            End If
        Next
    End Sub

    Public Event OnLineStateChanged(ByVal sender As vSetClient, ByVal e As VelroTo.VX.VxStudioLineStateChangedEventArgs)

End Class
