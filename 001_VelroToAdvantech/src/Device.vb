' Wraps one digital I/O card opened through the Driver calls. The constructor opens the handle,
' reads the feature block to size an input cache of one entry per input channel and an output
' cache of whole 8-line ports, seeds the input cache, and then starts a background thread. That
' thread enables driver events and waits on DRV_CheckEvent in a loop. On interrupt codes it calls
' RefreshInputStates, which reads port bytes and passes each bit to inputChanged, which raises
' InputStateChanged only for bits whose cached value differs. SetOutputState rebuilds a port byte
' from the output cache and writes it, and Dispose closes the handle, which ends the watch loop.
Imports System.Threading
Imports System.Runtime.InteropServices

Public Class Device
    Implements IDisposable


    ''' <summary>
    ''' Fixed block of MAX_OUTPUT_PORTS bytes, marshalled inline with one byte per port, used for
    ''' both reads and writes. Initialize must run before StructureToPtr so the array has all 32
    ''' entries.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure Buffer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MAX_OUTPUT_PORTS)> _
        Public Data As Byte()

        Public Sub Initialize()
            ReDim Data(MAX_OUTPUT_PORTS - 1)
        End Sub
    End Structure

    ''' <summary>
    ''' Holds the single UShort code that the driver writes into the slot watchEvent passes in
    ''' PT_CheckEvent.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure EventType
        Public Value As UShort
    End Structure

    Private disposedValue As Boolean
    Public Event InputStateChanged As EventHandler(Of InputStateEventArgs)

    Private _deviceName As String
    Private _deviceNumber As Integer
    Private _deviceHandle As IntPtr
    Private features As Driver.DEVFEATURES

    ''' <summary>
    ''' Created with the instance but started only at the end of the constructor, after both caches
    ''' exist, because watchEvent calls RefreshInputStates.
    ''' </summary>
    Private eventThread As New Thread(AddressOf watchEvent)
    Private Const MAX_OUTPUT_PORTS = 32

    Public Sub New(ByVal deviceNumber As Integer,
                   ByVal deviceName As String)

        _deviceNumber = deviceNumber
        _deviceName = deviceName

        ' Any nonzero driver code becomes a DriverException here, so a failed open leaves no
        ' features read and no thread started.
        Devices.checkError(Driver.DRV_DeviceOpen(deviceNumber, _deviceHandle))

        ' Get channel count
        Dim buffer As New Driver.PT_DeviceGetFeatures()

        ' An unmanaged buffer sized for DEVFEATURES is handed to the driver and copied back into a
        ' managed structure. It is freed in Finally even when checkError throws.
        buffer.Buffer = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Driver.DEVFEATURES)))
        buffer.Size = Marshal.SizeOf(GetType(Driver.DEVFEATURES))

        Try
            Devices.checkError(Driver.DRV_DeviceGetFeatures(_deviceHandle, buffer))
            features = DirectCast(Marshal.PtrToStructure(buffer.Buffer, GetType(Driver.DEVFEATURES)), Driver.DEVFEATURES)
        Finally
            Marshal.FreeHGlobal(buffer.Buffer)
        End Try

        VelroTo.Common.Log.General.WriteLine(String.Format("{0} - {1} {2}", ToString(), Devices.bytesToString(features.szDriverName), Devices.bytesToString(features.szDriverVer)))

        ' A port holds 8 channels, and a part-filled port is counted, so 32 channels give 4
        ' ports, 12 channels give 2 and 20 channels give 3.
        TotalOutputChannels = (features.usMaxDOChl + 7) \ 8
        ' Inputs get exactly usMaxDIChl entries rather than a whole number of ports, so
        ' inputChanged can drop the spare bits of a part-filled last port.
        _inputs = New List(Of Boolean)
        For i As Integer = 1 To features.usMaxDIChl
            _inputs.Add(False)
        Next


        ' TotalInputChannels is a port count too, and it is the count RefreshInputStates asks
        ' readPorts for.
        TotalInputChannels = (features.usMaxDIChl + 7) \ 8
        _outputs = New List(Of Boolean)
        ' One entry for every line of every port, as SetOutputState writes whole ports.
        For i As Integer = 1 To TotalOutputChannels * 8
            _outputs.Add(False)
        Next

        ' Read inuts, then start the check changes thread
        RefreshInputStates()

        ' No handler can be attached before New returns, so the first read above only seeds the
        ' cache and logs. IsBackground keeps this thread from holding the process open if Dispose
        ' is never called.
        eventThread.Name = Me.ToString() + " WatchEvent"
        eventThread.IsBackground = True
        eventThread.Start()

    End Sub

    ''' <summary>
    ''' Returns all MAX_OUTPUT_PORTS bytes of the buffer whatever portCount is, so callers must
    ''' bound their own loops. The buffer is copied to unmanaged memory, filled by DRV_ReadPorts and
    ''' copied back.
    ''' </summary>
    Private Function readPorts(portStart As Integer, portCount As Integer) As Byte()
        If (portCount > MAX_OUTPUT_PORTS) Then
            Throw New ArgumentException("Port count exceeded maximum value", "portCount")
        End If

        Dim buffer As Buffer = Nothing
        buffer.Initialize()

        Dim hBuf As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Buffer)))

        Try
            Marshal.StructureToPtr(buffer, hBuf, False)
            Devices.checkError(Driver.DRV_ReadPorts(_deviceHandle, portStart, portCount, hBuf))
            buffer = DirectCast(Marshal.PtrToStructure(hBuf, GetType(Buffer)), Buffer)

        Finally
            Marshal.FreeHGlobal(hBuf)
        End Try

        Return buffer.Data
    End Function

    ' Device Output Handling

    ' Set output
    Public Sub SetOutputState(index As Integer,
                              closed As Boolean)

        ' Example: index 13 gives port 1, and the byte is rebuilt from cached outputs 8 to 15. The
        ' other seven lines on the port are written with their cached values.
        _outputs(index) = closed

        Dim channel As Integer
        ' index must be below TotalOutputChannels * 8, or the cache update above throws before
        ' anything is written. DivRem splits index into port and line, so index 21 gives port 2.
        Dim port As Integer = Math.DivRem(index, 8, channel)

        ' Write the current values of the output bits to the device.
        Dim i As Integer = port * 8
        ' Cached output i + k sets bit k, worth 2^k. With outputs 8 and 10 closed on port 1, the
        ' byte is 1 + 4 = 5.
        Dim value As Byte = 0

        If _outputs(i + 0) = True Then
            value = value Or CByte(1)
        End If

        If _outputs(i + 1) = True Then
            value = value Or CByte(2)
        End If

        If _outputs(i + 2) = True Then
            value = value Or CByte(4)
        End If

        If _outputs(i + 3) = True Then
            value = value Or CByte(8)
        End If

        If _outputs(i + 4) = True Then
            value = value Or CByte(16)
        End If

        If _outputs(i + 5) = True Then
            value = value Or CByte(32)
        End If

        If _outputs(i + 6) = True Then
            value = value Or CByte(64)
        End If

        If _outputs(i + 7) = True Then
            value = value Or CByte(128)
        End If

        ' Only this one port is written, and the card's other ports are untouched.
        writePorts(port, New Byte() {value})

    End Sub

    ''' <summary>
    ''' Copies values into the front of a zeroed 32-byte buffer and passes values.Length as the port
    ''' count, so only that many ports from portStart are written.
    ''' </summary>
    Private Sub writePorts(portStart As Integer,
                           values As Byte())

        If (values.Length > MAX_OUTPUT_PORTS) Then
            Throw New ArgumentException("Too many values", "values")
        End If

        Dim buffer As Buffer = Nothing
        buffer.Initialize()

        For i As Integer = 0 To values.Length - 1
            buffer.Data(i) = values(i)
        Next

        Dim hBuf As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Buffer)))

        Try
            Marshal.StructureToPtr(buffer, hBuf, False)
            Devices.checkError(Driver.DRV_WritePorts(_deviceHandle, portStart, values.Length, hBuf))
        Finally
            Marshal.FreeHGlobal(hBuf)
        End Try

    End Sub


    Public Overrides Function ToString() As String
        Return String.Format("{0} ({1})", _deviceName, _deviceNumber)
    End Function

    Private Sub closeDevice()

        ' Once the handle is zeroed, a second call does nothing.
        If _deviceHandle.Equals(IntPtr.Zero) Then Return

        ' Events are disabled while the handle is still valid, before the close.
        If eventEnabled Then
            enableEvent(False)
        End If

        Driver.DRV_DeviceClose(_deviceHandle)
        ' Zeroing the handle is what ends the watch loop at its next check. The thread may still
        ' be blocked in DRV_CheckEvent for up to its 10000 ms wait, so it gets 100 ms to finish
        ' and is then aborted.
        _deviceHandle = IntPtr.Zero

        If eventThread.IsAlive Then
            ' Stop the thread
            If Common.Log.Instance IsNot Nothing Then Common.Log.General.WriteLine("{0} - waiting for event thread", ToString())
            If Not eventThread.Join(100) AndAlso eventThread.IsAlive Then
                eventThread.Abort()
            End If
            If Common.Log.Instance IsNot Nothing Then Common.Log.General.WriteLine("{0} - waited", ToString())
        End If

    End Sub

    ' Switch event handling
    Private eventEnabled As Boolean


    ' Event handling
    Private Sub enableEvent(enable As Boolean)
        Dim retData As New Driver.PT_EnableEvent
        retData.EventType = 1
        retData.Enabled = IIf(enable, 1, 0)
        retData.Count = 1
        Dim hBuf As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Driver.PT_EnableEvent)))
        Try
            Marshal.StructureToPtr(retData, hBuf, False)
            Devices.checkError(Driver.DRV_EnableEvent(_deviceHandle, hBuf))
        Finally
            Marshal.FreeHGlobal(hBuf)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on eventThread. eventEnabled is set only after enableEvent succeeds, so closeDevice
    ''' disables events only when they were turned on. The EventType slot is allocated once and
    ''' reused, while a PT_CheckEvent block is allocated, filled and freed on each pass.
    ''' </summary>
    Private Sub watchEvent()

        Try
            enableEvent(True)
            eventEnabled = True

            Dim eventdata As New Driver.PT_CheckEvent
            Dim hBuf As IntPtr

            Dim retValue As EventType = Nothing
            eventdata.EventType = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(EventType)))
            ' Each wait returns after at most 10000 ms, which lets the loop recheck the handle.
            eventdata.Milliseconds = 10000

            Try

                While Not _deviceHandle.Equals(IntPtr.Zero)

                    hBuf = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Driver.PT_CheckEvent)))

                    Try
                        Marshal.StructureToPtr(eventdata, hBuf, False)
                        Devices.checkError(Driver.DRV_CheckEvent(_deviceHandle, hBuf))
                    Finally
                        Marshal.FreeHGlobal(hBuf)
                    End Try

                    ' Reads the code the driver left in the shared slot during the call.
                    retValue = DirectCast(Marshal.PtrToStructure(eventdata.EventType, GetType(EventType)), EventType)

                    Select Case retValue.Value

                        Case 1 ' Success
                            Common.Log.General.WriteVerbose("{0} - event success", ToString())

                        ' The logged offset runs from 0 to 17. Any of these codes re-reads every
                        ' input port, not just one.
                        Case &H3400 To &H3411 ' Interupt (interrupts come in batchs of 18)
                            Common.Log.General.WriteLine("{0} - interrpt - {1}", ToString(), retValue.Value - &H3400)
                            RefreshInputStates()

                        Case &HFFFF ' Time out
                            Common.Log.General.WriteVerbose("{0} - timed out waiting for event", ToString())

                        ' This code is ignored without logging.
                        Case &HFFFE

                        Case Else
                            Common.Log.General.WriteWarning("{0} - event failed {1}", ToString(), retValue.Value)

                    End Select

                End While

                Common.Log.General.WriteLine("{0} - loop finished", ToString())

            Finally
                Marshal.FreeHGlobal(eventdata.EventType)
            End Try

        Catch ex As DriverException
            ' Any driver error ends the thread with only a warning, so input changes are no longer
            ' seen by this instance. The slot has already been freed by the Finally above.
            Common.Log.General.WriteWarning("{0} - Watching interupt - {1}", ToString(), ex.Message)
            Return
        Catch ex As Exception
            Common.Log.General.WriteError("{0} - {1}", ToString(), ex.ToString())
        End Try


    End Sub

    ''' <summary>
    ''' Public, and also called from the watch thread. Example: with usMaxDIChl 12,
    ''' TotalInputChannels is 2. Byte 0 gives inputs 0 to 7 and byte 1 gives 8 to 15, of which
    ''' inputChanged drops 12 to 15. At byte 2, bit is 16, so the loop exits.
    ''' </summary>
    Public Sub RefreshInputStates()

        ' Read inputs, avoid reading too often
        Dim bit As Integer

        ' Note that if the device has less than 8 bits on a port, then the last value read will have in-defined 
        ' values for the remaining bits. So do not expect the bits currently detected as false to remain false.
        For Each value As Byte In readPorts(0, TotalInputChannels)
            If (bit >= features.usMaxDIChl) Then Exit For
            inputChanged(bit + 0, (value And 1) = 1)
            inputChanged(bit + 1, (value And (1 << 1)) = (1 << 1))
            inputChanged(bit + 2, (value And (1 << 2)) = (1 << 2))
            inputChanged(bit + 3, (value And (1 << 3)) = (1 << 3))
            inputChanged(bit + 4, (value And (1 << 4)) = (1 << 4))
            inputChanged(bit + 5, (value And (1 << 5)) = (1 << 5))
            inputChanged(bit + 6, (value And (1 << 6)) = (1 << 6))
            inputChanged(bit + 7, (value And (1 << 7)) = (1 << 7))
            bit += 8
        Next

    End Sub


    Private Sub inputChanged(ByVal index As Integer,
                             ByVal closed As Boolean)

        ' Raises only on a change, on the calling thread (usually the watch thread). Handler
        ' exceptions are logged and swallowed so the loop continues. Bits of the last port past
        ' the channel count are no inputs.
        If index >= _inputs.Count Then Return
        If _inputs(index) <> closed Then
            _inputs(index) = closed
            Common.Log.General.WriteLine("{0} - input {1} changed to {2}", ToString(), index, closed)
            Try
                ' Dont block the device while the consumer code is working
                RaiseEvent InputStateChanged(Me, New InputStateEventArgs(index, closed))
            Catch ex As Exception
                Common.Log.General.WriteError("{0} - InputStateChanged - {1}", ToString(), ex.ToString())
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Both counts are in 8-line ports, not single channels.
    ''' </summary>
    Public Property TotalInputChannels As Integer

    Public Property TotalOutputChannels As Integer

    Private _inputs As List(Of Boolean)
    Private _outputs As List(Of Boolean)

    ''' <summary>
    ''' disposedValue makes repeated Dispose calls harmless. disposing is not consulted, so the
    ''' device is closed on either path.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then


            closeDevice()


            disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
