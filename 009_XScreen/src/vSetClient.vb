Imports System.Net.Sockets

''' <summary>
''' One vSet handset as vSetListener knows it: configured by the address it must connect from
''' (Key), then connected. Each CR/LF line the vSet sends is a command for the VX, handed to
''' SendCommandToServer; SendCommandToVSET writes a line back. SeizedLineNumber is the line the
''' handset holds, -1 for none.
''' </summary>
Public MustInherit Class vSetClient

    Protected LogInfo As New VelroTo.Common.SwitchLog("Vset", "Vset", TraceLevel.Info, VelroTo.Common.Log.Instance)
    Public ReadOnly Parent As vSetListener
    Public ReadOnly IPAddressOfDevice, IPAddressOfClient, IPAddressOfVX As String
    Public GUID As String
    Public SeizedLineNumber As Integer = -1
    Private _Client As TcpClient

    ''' <param name="ipAddressOfDevice">The vSet's own address.</param>
    ''' <param name="ipAddressOfClient">The XScreen (master or buddy) the vSet works for.</param>
    Public Sub New(ByVal parent As vSetListener, ByVal ipAddressOfDevice As String, ByVal ipAddressOfClient As String, ByVal ipAddressOfVX As String)
        Me.Parent = parent
        Me.IPAddressOfDevice = ipAddressOfDevice
        Me.IPAddressOfClient = ipAddressOfClient
        Me.IPAddressOfVX = ipAddressOfVX
    End Sub

    Public Function Key() As String
        Return IPAddressOfDevice
    End Function

    Public MustOverride Sub SendCommandToServer(ByVal sender As vSetClient, ByVal commandRequest As String, ByVal waitFor As Integer)

    ''' <summary>Takes the vSet's connection; with startListening its commands are read on a background thread.</summary>
    Public Sub Init(ByVal client As TcpClient, ByVal startListening As Boolean)
        _Client = client
        If startListening Then
            Dim reader As New Threading.Thread(AddressOf Listen)
            reader.IsBackground = True
            reader.Start()
        End If
    End Sub

    ''' <summary>Forwards each line, without waiting for the VX's reply (that comes back as received data); when the connection ends the listener configures the handset afresh.</summary>
    Private Sub Listen()
        Try
            Dim reader As New IO.StreamReader(_Client.GetStream(), Text.Encoding.ASCII)
            Dim command As String = reader.ReadLine()
            While command IsNot Nothing
                Try
                    SendCommandToServer(Me, command, 0)
                Catch ex As Exception
                    LogInfo.WriteWarning("vSet {0} command '{1}' failed - {2}", Key(), command, ex.Message)
                End Try
                command = reader.ReadLine()
            End While
        Catch ex As Exception
            LogInfo.WriteLine("vSet {0} connection ended - {1}", Key(), ex.Message)
        End Try
        Disconnect()
        Parent.OnVSetDisconnected(Me)
    End Sub

    ''' <summary>Writes one line to the vSet; dropped while it is not connected.</summary>
    Protected Sub SendCommandToVSET(ByVal vxResponse As String)
        Dim data As Byte() = Text.Encoding.ASCII.GetBytes(vxResponse & vbCrLf)
        SyncLock Me
            Try
                If _Client IsNot Nothing Then _Client.GetStream().Write(data, 0, data.Length)
            Catch ex As Exception
                LogInfo.WriteWarning("vSet {0} send failed - {1}", Key(), ex.Message)
            End Try
        End SyncLock
    End Sub

    Public Sub Disconnect()
        SyncLock Me
            If _Client IsNot Nothing Then _Client.Close()
            _Client = Nothing
        End SyncLock
    End Sub

End Class
