' Drives a GPIO device over a TCP text protocol. The constructor connects and sends LOGIN, ADD GPO
' and ADD GPI, and the Set methods build GPO/GPI command lines ending in a carriage return.
' Incoming bytes are buffered in DataRecieved until a CRLF arrives, and each complete line then
' goes to HandleLine. HandleLine creates or updates one AxiaGpio per port number in the Inputs or
' Outputs table. Pin changes from those objects return through OnGPIStateChanged/OnGPOStateChanged
' and are raised again as this class's events, and a dropped connection disposes the client and
' raises Disconnected.
Imports System.ComponentModel
Imports System.Text
Imports VelroTo.Common
Imports VelroTo.Net

''' <summary>
''' With this attribute, each LicenseManager.Validate call in the constructors throws
''' LicenseException when the provider grants no license.
''' </summary>
<LicenseProvider(GetType(BBLicenseProvider))> _
Public Class AxiaAudioDriver
    Implements IDisposable

    Friend Shared Log As New SwitchLog("AxiaAudioDriver", "AxiaAudioDriver", TraceLevel.Info, VelroTo.Common.Log.Instance)

    ''' <summary>
    ''' Integer division, giving 16.
    ''' </summary>
    Public Const DualGPIOs As Integer = 32 \ 2

    Private Remote As System.Net.IPEndPoint

    ''' <summary>
    ''' The tcp connection associated with this instance
    ''' </summary>
    Private WithEvents _Tcp As TcpClient

    ''' <summary>
    ''' Create a new instance of AxiaAudioDriver.  
    ''' Required for licensing.  Do not use directly.
    ''' </summary>
    <Obsolete("Only for use by license provider")> _
    Public Sub New()
        ' Only the license is checked here; Remote and _Tcp stay Nothing, so this instance has no
        ' connection to send on.
        LicenseManager.Validate(GetType(AxiaAudioDriver))
    End Sub

    ''' <summary>
    ''' Creates a new instance of AxiaAudioDriver.  This is the only exposed constructor.
    ''' </summary>
    ''' <param name="remoteEp">The IPEndPoint of the driver to connect to</param>
    Public Sub New(ByVal remoteEp As System.Net.IPEndPoint)
        LicenseManager.Validate(GetType(AxiaAudioDriver))

        Remote = remoteEp

        _Tcp = New TcpClient(remoteEp, "")

        ' The commands go out through Send in this order before the constructor returns, and any
        ' replies arrive later in DataRecieved.
        Send("LOGIN")

        Send("ADD GPO")
        Send("ADD GPI")
    End Sub

    ''' <summary>
    ''' An upper bound of Short.MaxValue - 1 gives 32767 slots, and the slot index is the port
    ''' number minus one, so ports 1 to 32767 fit; a slot stays Nothing until the device first
    ''' reports that port.
    ''' </summary>
    Private Inputs(Short.MaxValue - 1) As AxiaGpio ' an Element's GPIO numbers are Livewire channels (1-32767), not 1-16
    Private Outputs(Short.MaxValue - 1) As AxiaGpio

    Public Event Disconnected As EventHandler
    Public Event GpiStateChange As EventHandler(Of AxiaGpioStateChangeEventArgs)
    Public Event GpoStateChange As EventHandler(Of AxiaGpioStateChangeEventArgs)

    Public Sub SetGpo(ByVal gpoNumber As Integer, ByVal pin As Integer, ByVal state As AxiaGpio.GpioState)
        Dim sb As New System.Text.StringBuilder
        ' Writes one character per pin, with 'x' for every pin except the zero-based pin, so only
        ' that pin is asked to change. Example: gpoNumber 3, pin 2, High gives "GPO 3 xxHxx"; a
        ' pin outside 0 to 4 gives "xxxxx".
        For n As Integer = 0 To AxiaGpio.DualPins - 1
            If n = pin Then
                sb.Append(AxiaGpio.GetGpioStateChar(state))
            Else
                sb.Append("x")
            End If
        Next
        Send(String.Format("GPO {0} {1}", gpoNumber, sb))
    End Sub

    Public Sub SetGpos(ByVal gpoNumber As Integer, ByVal pin As Integer, ByVal state() As AxiaGpio.GpioState)
        Dim sb As New System.Text.StringBuilder
        For n As Integer = 0 To AxiaGpio.DualPins - 1
            ' Sets all five pins from state(0) to state(4), so the array needs at least five
            ' entries.
            sb.Append(AxiaGpio.GetGpioStateChar(state(n)))
        Next
        Send(String.Format("GPO {0} {1}", gpoNumber, sb))
    End Sub

    Public Sub SetGpi(ByVal gpiNumber As Integer, ByVal pin As Integer, ByVal state As AxiaGpio.GpioState)
        Dim sb As New System.Text.StringBuilder
        For n As Integer = 0 To AxiaGpio.DualPins - 1
            If n = pin Then
                sb.Append(AxiaGpio.GetGpioStateChar(state))
            Else
                sb.Append("x")
            End If
        Next
        Send(String.Format("GPI {0} {1}", gpiNumber, sb))
    End Sub

    Public Sub SetGpis(ByVal gpiNumber As Integer, ByVal pin As Integer, ByVal state() As AxiaGpio.GpioState)
        Dim sb As New System.Text.StringBuilder
        For n As Integer = 0 To AxiaGpio.DualPins - 1
            sb.Append(AxiaGpio.GetGpioStateChar(state(n)))
        Next
        Send(String.Format("GPI {0} {1}", gpiNumber, sb))
    End Sub

    Private Sub Send(ByVal text As String)
        Log.WriteVerbose("{0} - sending {1}", Me.ToString, text)
        ' A carriage return terminates each command, and the text is encoded with the system
        ' default code page.
        _Tcp.SendPacketAsync(System.Text.Encoding.Default.GetBytes(text & ControlChars.Cr), Nothing)
    End Sub

    ''' <summary>
    ''' The Static buffer lives for each instance between calls and holds a partial line across TCP
    ''' chunks. Example: the chunks "GPO 1 HH" then "xxx" &amp; vbCrLf &amp; "GPI" leave "GPO 1
    ''' HHxxx" &amp; vbCrLf &amp; "GPI"; Split gives "GPO 1 HHxxx", which is handled, and "GPI",
    ''' which is kept.
    ''' </summary>
    Private Sub DataRecieved(ByVal sender As Object, ByVal e As VelroTo.Net.DataReceivedEventArgs) Handles _Tcp.DataReceived
        'Stores the raw data being received as a line
        Static ReadLine As New StringBuilder

        Dim line As String = System.Text.Encoding.Default.GetString(e.Data)
        Log.WriteVerbose("{0} - received {1} bytes - {2}", Me.ToString, e.Data.Length, line)

        'INPUT STREAM are broken up by \r - Lets buffer it and output when a full line has been read
        ReadLine.Append(line)

        'Output the buffered lines once a \r\n (0xD 0xA) has been received
        If ReadLine.ToString.Contains(vbCrLf) Then

            Dim lines() As String = Split(ReadLine.ToString, vbCrLf) 'Result adds \r but not \n, hence use of vbCrLf (\r\n)
            ' The loop stops before the last element, which is the text after the final CRLF
            ' (empty when the buffer ended on CRLF), and it skips empty lines left by consecutive
            ' CRLFs.
            For i As Integer = 0 To lines.Length - 2
                If Not String.IsNullOrEmpty(lines(i)) Then HandleLine(lines(i))
            Next

            'Keep the unfinished trailing fragment in the line buffer
            ReadLine = New StringBuilder(lines(lines.Length - 1))

        End If

    End Sub

    ''' <summary>
    ''' Acts on each full line received from the device
    ''' </summary>
    ''' <param name="line"></param>
    Private Sub HandleLine(ByVal line As String)
        ' BEGIN and END lines are accepted and ignored.
        If line = "BEGIN" Then

        ElseIf line = "END" Then

        ElseIf line.StartsWith("GPO ") Then
            Dim data() As String = line.Split(" "c)
            Dim gpioNumber As Integer
            ' Rejects a line with fewer than three fields, a port that is not a number, or a
            ' number outside 1 to 32767; any fields after the third are ignored.
            If data.Length < 3 OrElse Not Integer.TryParse(data(1), gpioNumber) OrElse gpioNumber < 1 OrElse gpioNumber > Outputs.Length Then
                Log.WriteWarning("{0} - invalid line received - {1}", Me.ToString, line)
                Return
            End If
            Dim state As String = data(2)

            ' On first sighting, the AxiaGpio constructor processes the state before the handler
            ' is attached, so the first H or L pins raise no GpoStateChange; only later lines for
            ' the port do. A state that is not five recognised characters makes AxiaGpio throw out
            ' of HandleLine.
            If Outputs(gpioNumber - 1) Is Nothing Then
                Dim newGpo As New AxiaGpio(gpioNumber, state)
                Outputs(gpioNumber - 1) = newGpo
                AddHandler newGpo.StateChange, AddressOf OnGPOStateChanged
            Else
                Outputs(gpioNumber - 1).ProcessState(state)
            End If

        ElseIf line.StartsWith("GPI ") Then
            Dim data() As String = line.Split(" "c)
            Dim gpioNumber As Integer
            If data.Length < 3 OrElse Not Integer.TryParse(data(1), gpioNumber) OrElse gpioNumber < 1 OrElse gpioNumber > Inputs.Length Then
                Log.WriteWarning("{0} - invalid line received - {1}", Me.ToString, line)
                Return
            End If
            Dim state As String = data(2)

            If Inputs(gpioNumber - 1) Is Nothing Then
                Dim newGpi As New AxiaGpio(gpioNumber, state)
                Inputs(gpioNumber - 1) = newGpi
                AddHandler newGpi.StateChange, AddressOf OnGPIStateChanged
            Else
                Inputs(gpioNumber - 1).ProcessState(state)
            End If

        ElseIf line.StartsWith("ERROR ") Then
            ' Substring(6) drops the "ERROR " prefix.
            Log.WriteError("{0} - received - {1}", Me.ToString, line.Substring(6))
        Else
            Log.WriteWarning("{0} - unknown line received - {1}", Me.ToString, line)
        End If
    End Sub

    Private Sub OnGPOStateChanged(ByVal sender As Object, ByVal e As AxiaGpioStateChangeEventArgs)
        ' Exceptions from subscribers are logged here and so do not propagate back into
        ' AxiaGpio.ProcessState and the receive handler.
        Try
            Log.WriteLine("{0} - OnGPOStateChanged - GPO {1}, Pin {2} - {3}", Me.ToString, e.GpioNumber, e.Pin, e.State)
            RaiseEvent GpoStateChange(Me, e)
        Catch ex As Exception
            Log.WriteError("{0} - OnGPOStateChanged - {1}", Me.ToString, ex.ToString)
        End Try
    End Sub

    Private Sub OnGPIStateChanged(ByVal sender As Object, ByVal e As AxiaGpioStateChangeEventArgs)
        Try
            Log.WriteLine("{0} - OnGPIStateChanged - GPI {1} Pin {2} - {3}", Me.ToString, e.GpioNumber, e.Pin, e.State)
            RaiseEvent GpiStateChange(Me, e)
        Catch ex As Exception
            Log.WriteError("{0} - OnGPIStateChanged - {1}", Me.ToString, ex.ToString)
        End Try
    End Sub

    Private Sub Tcp_Disconnected(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Tcp.Disconnected
        _Tcp.Dispose()
        ' Because _Tcp is now Nothing, a later Close skips the client.
        _Tcp = Nothing

        RaiseEvent Disconnected(Me, EventArgs.Empty)
    End Sub

    Public Sub Close()
        If _Tcp IsNot Nothing Then
            _Tcp.Dispose()
            _Tcp.Close()
        End If
    End Sub

    Private disposed As Boolean = False
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag means repeated Dispose calls run Close only once.
        If Not Me.disposed Then
            If disposing Then
                Close()
            End If
        End If
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Overrides Function ToString() As String
        ' Every log line uses this as its prefix, naming the instance by its endpoint.
        Return String.Format("AxiaAudioDriver {0}", Remote)
    End Function

End Class
