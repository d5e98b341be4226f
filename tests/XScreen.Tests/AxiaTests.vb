Imports System.ComponentModel
Imports System.Net
Imports System.Threading
Imports VelroTo.Axia

<Collection("LicenseManager")>
Public Class AxiaTests

    Private Class KeyContext
        Inherits LicenseContext
        Public Overrides Function GetSavedLicenseKey(type As Type, resourceAssembly As Reflection.Assembly) As String
            Return If(type Is GetType(AxiaAudioDriver), "test key", Nothing)
        End Function
    End Class

    <Fact>
    Public Sub AxiaDriver_SubscribesReportsPinChangesAndSetsGpo()
        Dim node As New Sockets.TcpListener(IPAddress.Loopback, 0)
        node.Start()
        Dim commands As String = ""
        Dim nodeTask = Tasks.Task.Run(Sub()
                                          Using c = node.AcceptTcpClient(), st = c.GetStream()
                                              Dim buf(255) As Byte
                                              Do Until commands.Split(ControlChars.Cr).Length > 3
                                                  commands &= Text.Encoding.ASCII.GetString(buf, 0, st.Read(buf, 0, buf.Length))
                                              Loop
                                              Dim report As Byte() = Text.Encoding.ASCII.GetBytes("GPI 1 hhhhh" & vbCrLf & "GPI 1 Lhhhh" & vbCrLf)
                                              st.Write(report, 0, report.Length)
                                              Do Until commands.Split(ControlChars.Cr).Length > 4
                                                  commands &= Text.Encoding.ASCII.GetString(buf, 0, st.Read(buf, 0, buf.Length))
                                              Loop
                                          End Using
                                      End Sub)
        Dim saved As LicenseContext = LicenseManager.CurrentContext
        LicenseManager.CurrentContext = New KeyContext()
        Dim driver As AxiaAudioDriver
        Try
            driver = New AxiaAudioDriver(DirectCast(node.LocalEndpoint, IPEndPoint))
        Finally
            LicenseManager.CurrentContext = saved
        End Try
        Dim changed As AxiaGpioStateChangeEventArgs = Nothing, gotChange As New ManualResetEvent(False), gone As New ManualResetEvent(False)
        AddHandler driver.GpiStateChange, Sub(s, e)
                                              changed = e
                                              gotChange.Set()
                                          End Sub
        AddHandler driver.Disconnected, Sub(s, e) gone.Set()
        Assert.True(gotChange.WaitOne(5000))
        Assert.Equal(1, changed.GpioNumber)
        Assert.Equal(0, changed.Pin)
        Assert.Equal(AxiaGpio.GpioState.Low, changed.State)
        driver.SetGpo(2, 1, AxiaGpio.GpioState.High)
        Assert.True(gone.WaitOne(5000))
        Assert.Equal("LOGIN" & vbCr & "ADD GPO" & vbCr & "ADD GPI" & vbCr & "GPO 2 xHxxx" & vbCr, commands)
        nodeTask.Wait(5000)
        node.Stop()
    End Sub

End Class
