Imports System.Net
Imports System.Threading
Imports VelroTo.Net

Public Class NetTests

    Private Shared Function FreePort() As Integer
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = DirectCast(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    <Fact>
    Public Sub TcpClientAndListener_ExchangePacketsWithEvents()
        Dim port As Integer = FreePort()
        Dim listener As New VelroTo.Net.TcpListener()
        Dim server As BBTcpClient = Nothing
        Dim serverReady As New ManualResetEvent(False), packetIn As New ManualResetEvent(False)
        Dim received As BBTcpClientDataReceived = Nothing
        AddHandler listener.NewClient, Sub(s, e)
                                           server = New BBTcpClient(e.TcpClient)
                                           AddHandler server.DataReceived, Sub(s2, d)
                                                                               received = d
                                                                               packetIn.Set()
                                                                           End Sub
                                           serverReady.Set()
                                       End Sub
        listener.Listen(port, IPAddress.Loopback)

        Dim client As New VelroTo.Net.TcpClient(New IPEndPoint(IPAddress.Loopback, port), "")
        Dim inText As New Text.StringBuilder(), lineIn As New ManualResetEvent(False), sent As Integer, disconnected As New ManualResetEvent(False)
        AddHandler client.DataReceived, Sub(s, e)
                                            SyncLock inText
                                                inText.Append(Text.Encoding.UTF8.GetString(e.Data))
                                                If inText.ToString().EndsWith(vbCrLf) Then lineIn.Set()
                                            End SyncLock
                                        End Sub
        AddHandler client.DataSent, Sub(s, e) Interlocked.Increment(sent)
        AddHandler client.Disconnected, Sub(s, e) disconnected.Set()
        Assert.True(serverReady.WaitOne(5000))

        client.SendPacket(Text.Encoding.UTF8.GetBytes("4" & vbTab & "a%20b" & vbTab & "42" & vbCrLf))
        Assert.True(packetIn.WaitOne(5000))
        Assert.Equal(4, received.PacketId)
        Assert.Equal("a b", CStr(received.Parameters(0)))
        Assert.Equal("42", CStr(received.Parameters(1)))
        Assert.Equal(1, sent)

        server.Send(2, New Collections.ArrayList(New Object() {"x" & vbTab & "y", 7}))
        Assert.True(lineIn.WaitOne(5000))
        Assert.Equal("2" & vbTab & "x%09y" & vbTab & "7" & vbCrLf, inText.ToString())

        listener.Close()
        client.SendPacketAsync(Text.Encoding.ASCII.GetBytes("bad packet" & vbCrLf), Nothing)
        Assert.True(disconnected.WaitOne(5000)) ' the server drops a peer that sends a non-packet line
        client.Dispose()
        client.Close()
    End Sub

    <Fact>
    Public Sub Telnet_WaitForReturnsIndexAndRefusesOptions()
        Dim server As New Sockets.TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Dim port As Integer = DirectCast(server.LocalEndpoint, IPEndPoint).Port
        Dim serverGot As String = Nothing
        Dim serverTask = Tasks.Task.Run(Sub()
                                            Using c = server.AcceptTcpClient(), st = c.GetStream()
                                                Dim hello As Byte() = New Byte() {255, 253, 1}.Concat(Text.Encoding.ASCII.GetBytes("Device X" & vbCrLf & "login: ")).ToArray()
                                                st.Write(hello, 0, hello.Length)
                                                Dim buf(99) As Byte, got As String = ""
                                                Do Until got.Contains(vbCrLf)
                                                    got &= Text.Encoding.GetEncoding(28591).GetString(buf, 0, st.Read(buf, 0, buf.Length))
                                                Loop
                                                serverGot = got
                                                Dim reply As Byte() = Text.Encoding.ASCII.GetBytes("Software Version : 3.1" & vbCrLf & "127.0.0.1>")
                                                st.Write(reply, 0, reply.Length)
                                                st.Read(buf, 0, buf.Length) ' until the client closes
                                            End Using
                                        End Sub)
        Dim telnet As New TelnetClient(IPAddress.Loopback, port, 3)
        telnet.Connect()
        Assert.Equal(1, telnet.WaitFor("Lockout for ", "login: "))
        telnet.SendAndWait("admin", "127.0.0.1>")
        Assert.Equal("3.1", telnet.FindStringBetween("Software Version : ", vbCrLf, ""))
        Assert.Equal("none", telnet.FindStringBetween("Productname : ", vbCrLf, "none"))
        Assert.StartsWith("Device X", telnet.SessionLog)
        Assert.Equal(New Byte() {255, 252, 1}, Text.Encoding.GetEncoding(28591).GetBytes(serverGot.Substring(0, 3)))
        Assert.EndsWith("admin" & vbCrLf, serverGot)
        telnet.Timeout = 1
        Assert.Throws(Of TimeoutException)(Function() telnet.WaitFor("never"))
        telnet.Disconnect()
        serverTask.Wait(5000)
        server.Stop()
    End Sub

End Class
