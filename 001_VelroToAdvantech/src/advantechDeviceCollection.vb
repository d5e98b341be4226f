' Drives digital I/O cards through the Automation.BDaq controls. DAQNaviDevices lists the
' supported devices and holds the shared log. DAQNaviDevice selects one card on an input control
' and an output control in StartDevice, sizes its caches, and starts a one-shot 100 ms timer that
' re-arms itself after each poll. Each poll reads input port bytes, and inputChanged raises
' InputStateChanged for bits that changed. SetOutputState rebuilds a port byte from the output
' cache and writes it, while StopDevice stops polling under the same lock the poll takes and
' releases both controls.
Imports System.Threading
Imports System.Runtime.InteropServices

Imports Automation.BDaq

Public Class DAQNaviDevices

    Friend Shared Log As New VelroTo.Common.SwitchLog("Advantech", "Advantech", TraceLevel.Info, VelroTo.Common.Log.Instance)

    Public Shared Function GetDeviceList() As Dictionary(Of Integer, String)
        Dim result As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)

        ' This output control is used only to enumerate and describe devices, and it is disposed
        ' before returning.
        Dim instantDoCtrl As New Automation.BDaq.InstantDoCtrl
        Dim supportedDevices As Integer = instantDoCtrl.SupportedDevices.Count
        Log.WriteLine(String.Format("Found {0} supported devices.", supportedDevices))

        For i As Integer = 0 To supportedDevices - 1
            Dim devNumber As Integer = instantDoCtrl.SupportedDevices(i).DeviceNumber
            instantDoCtrl.SelectedDevice = New Automation.BDaq.DeviceInformation(devNumber)
            Dim deviceName As String = instantDoCtrl.SelectedDevice.Description
            Log.WriteLine(String.Format("Adding Device {0} - {1} to available devices.", devNumber, deviceName))
            ' Keys are positions 0, 1, 2 and so on in SupportedDevices, and devNumber is only
            ' logged.
            result.Add(i, deviceName)
        Next

        instantDoCtrl.Dispose()
        Return result

    End Function

End Class

Public Class DAQNaviDevice

    Public Property DeviceName As String
    Public Property DeviceNumber As Integer
    Private WithEvents DeviceInputs As New Automation.BDaq.InstantDiCtrl
    Private WithEvents DeviceOutputs As New Automation.BDaq.InstantDoCtrl
    Private Property Inputs As List(Of Boolean)
    Private Property Outputs As List(Of Boolean)
    Public Property TotalDeviceInputChannels As Double
    Public Property TotalDeviceOutputChannels As Double

    ''' <summary>
    ''' Leaves DeviceName as Nothing and DeviceNumber as 0, which is the number StartDevice then
    ''' selects.
    ''' </summary>
    Public Sub New()
        Inputs = New List(Of Boolean)
        Outputs = New List(Of Boolean)
        DeviceNumber = 0
    End Sub

    Public Sub New(ByVal deviceNumber As Integer,
                   ByVal deviceName As String)
        Inputs = New List(Of Boolean)
        Outputs = New List(Of Boolean)
        Me.DeviceNumber = deviceNumber
        Me.DeviceName = deviceName
    End Sub

    Public Event InputStateChanged As EventHandler(Of InputStateEventArgs)

    Public Sub StartDevice()
        ' Start up the device and read the inputs one time, then refresh on demand
        DAQNaviDevices.Log.WriteLine("Device {0} starting...", ToString())
        DeviceInputs.SelectedDevice = New Automation.BDaq.DeviceInformation(DeviceNumber)
        ' Division with / gives a Double port count. With 12 channels it is 1.5, and the loop
        ' below runs to 1.5 * 8 = 12, so the cache holds exactly ChannelCountMax entries.
        TotalDeviceInputChannels = (CType(DeviceInputs.Features, Automation.BDaq.DioFeatures).ChannelCountMax / 8)
        DAQNaviDevices.Log.WriteLine("Device {0}  has {1} input channels...", ToString(), TotalDeviceInputChannels)
        ' Create the list of inputs
        For i As Integer = 1 To (TotalDeviceInputChannels * 8)
            Inputs.Add(False)
        Next

        ' Start up the device and read the outputs,  then refresh on demand
        DeviceOutputs.SelectedDevice = New Automation.BDaq.DeviceInformation(DeviceNumber)
        TotalDeviceOutputChannels = (CType(DeviceOutputs.Features, Automation.BDaq.DioFeatures).ChannelCountMax / 8)
        DAQNaviDevices.Log.WriteLine("Device {0} has {1} output channels...", ToString(), TotalDeviceOutputChannels)

        ' Create the list of outputs
        For i As Integer = 1 To (TotalDeviceOutputChannels * 8)
            Outputs.Add(False)
        Next

        ' listen for changes every 100 milliseconds 
        RefreshTimer = New Timers.Timer(100)
        RefreshTimer.AutoReset = False
        AddHandler RefreshTimer.Elapsed, AddressOf RefreshTimer_Elapsed
        Running = True
        RefreshTimer.Start()

    End Sub

    ' stop the device and release it
    Public Sub StopDevice()
        ' Must follow StartDevice, which creates RefreshTimer. Taking RefreshLock waits for any
        ' running poll, and once Running is false a later tick returns at once. The emptied caches
        ' make inputChanged ignore every bit.
        DAQNaviDevices.Log.WriteLine("Device {0} Stopping...", ToString())
        SyncLock RefreshLock
            Running = False
            RefreshTimer.Stop()
            RemoveHandler RefreshTimer.Elapsed, AddressOf RefreshTimer_Elapsed
            RefreshTimer.Dispose()
            DeviceInputs.Cleanup()
            DeviceOutputs.Cleanup()
            Outputs.Clear()
            Inputs.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. RaiseEvent happens inside this lock, and SyncLock is
    ''' re-entrant, so a handler calling StopDevice on this thread gets through. That is why Running
    ''' is checked again before re-arming.
    ''' </summary>
    Private Sub RefreshTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs)
        SyncLock RefreshLock
            If Not Running Then Return
            RefreshInputStates()
            If Running Then RefreshTimer.Start()
        End SyncLock
    End Sub

    Private Property RefreshTimer As Timers.Timer
    Private ReadOnly RefreshLock As New Object
    Private Running As Boolean

    ''' <summary>
    ''' Reads PortCount bytes. The ChannelCountMax check skips bytes lying wholly past the channels,
    ''' inputChanged drops spare bits in a part-filled last port, and a short array from a failed
    ''' read just ends the loop early.
    ''' </summary>
    Public Sub RefreshInputStates()
        ' Read inuts, avoid reading too often
        Dim InputBit As Integer
        ' Note that if the device has less than 8 bits on a port, then the last value read will have in-defined 
        ' values for the remaining bits. So do not expect the bits currently detected as false to remain false.
        For Each retValue As Byte In readPorts(0, CType(DeviceInputs.Features, Automation.BDaq.DioFeatures).PortCount)
            If (InputBit < CType(DeviceInputs.Features, Automation.BDaq.DioFeatures).ChannelCountMax) Then
                inputChanged(InputBit + 0, (retValue And 1) = 1)
                inputChanged(InputBit + 1, (retValue And (1 << 1)) = (1 << 1))
                inputChanged(InputBit + 2, (retValue And (1 << 2)) = (1 << 2))
                inputChanged(InputBit + 3, (retValue And (1 << 3)) = (1 << 3))
                inputChanged(InputBit + 4, (retValue And (1 << 4)) = (1 << 4))
                inputChanged(InputBit + 5, (retValue And (1 << 5)) = (1 << 5))
                inputChanged(InputBit + 6, (retValue And (1 << 6)) = (1 << 6))
                inputChanged(InputBit + 7, (retValue And (1 << 7)) = (1 << 7))
            End If
            InputBit += 8
        Next
    End Sub

    ''' <summary>
    ''' Reads ports one at a time through DeviceInputs. The result may hold fewer than portCount
    ''' bytes, or none if the first read fails.
    ''' </summary>
    Private Function readPorts(ByVal portStart As Integer,
                              ByVal portCount As Integer) As Byte()
        Dim tmpValue As Byte = 0
        Dim _portValues As New List(Of Byte)
        ' Self-defined status code of the invoked function.
        Dim retErrorCode As ErrorCode = ErrorCode.Success
        For Index As Integer = portStart To portStart + portCount - 1
            retErrorCode = DeviceInputs.Read(Index, tmpValue)
            ' A failed port read ends the read, so no later byte maps to the wrong
            ' input numbers.
            If (retErrorCode = ErrorCode.Success) Then
                _portValues.Add(tmpValue)
            Else
                DAQNaviDevices.Log.WriteError("{0} - reading port {1} failed - {2}", ToString(), Index, retErrorCode)
                Exit For
            End If
        Next
        Return _portValues.ToArray
    End Function

    ' Set output
    Public Sub SetOutputState(ByVal index As Integer,
                              ByVal state As Boolean)

        ' index must be below Outputs.Count. The cache is updated before the write, so it keeps
        ' the new state even if the write below throws.
        Outputs(index) = state

        Dim channel As Integer
        Dim port As Integer = Math.DivRem(index, 8, channel)

        ' Write the current values of the output bits to the device.
        index = port * 8
        Dim value As Byte = 0

        ' Bit 0 needs no bound because index itself lies in this port. Later bits are checked
        ' because Outputs holds exactly ChannelCountMax entries. With 12 outputs and index 10,
        ' port 1 covers outputs 8 to 11, and bits 4 to 7 are written as 0.
        If Outputs(index + 0) = True Then
            value = value Or CByte(1)
        End If

        If index + 1 < Outputs.Count AndAlso Outputs(index + 1) = True Then
            value = value Or CByte(2)
        End If

        If index + 2 < Outputs.Count AndAlso Outputs(index + 2) = True Then
            value = value Or CByte(4)
        End If

        If index + 3 < Outputs.Count AndAlso Outputs(index + 3) = True Then
            value = value Or CByte(8)
        End If

        If index + 4 < Outputs.Count AndAlso Outputs(index + 4) = True Then
            value = value Or CByte(16)
        End If

        If index + 5 < Outputs.Count AndAlso Outputs(index + 5) = True Then
            value = value Or CByte(32)
        End If

        If index + 6 < Outputs.Count AndAlso Outputs(index + 6) = True Then
            value = value Or CByte(64)
        End If

        If index + 7 < Outputs.Count AndAlso Outputs(index + 7) = True Then
            value = value Or CByte(128)
        End If

        ' value is a Byte, so this call resolves to the port overload below rather than back to
        ' this method.
        SetOutputState(port, value)

    End Sub

    ' Set the state of the output at the specified port
    Public Sub SetOutputState(ByVal port As Integer,
                              ByVal value As Byte)

        ' A non-success code from the library becomes an InvalidOperationException naming the port
        ' and the code.
        Dim retErrorCode As ErrorCode = DeviceOutputs.Write(port, value)
        If (retErrorCode <> ErrorCode.Success) Then
            Throw New InvalidOperationException(String.Format("{0} - writing port {1} failed - {2}", ToString(), port, retErrorCode))
        End If

    End Sub

    ''' <summary>
    ''' When called from a poll this runs inside RefreshLock, so a slow handler delays the next
    ''' poll.
    ''' </summary>
    Private Sub inputChanged(ByVal bit As Integer,
                             ByVal state As Boolean)

        If bit >= Inputs.Count Then Return
        If Inputs(bit) <> state Then
            Inputs.Item(bit) = state
            DAQNaviDevices.Log.WriteLine("{0} - input {1} changed to {2}", ToString(), bit, state)
            Try
                ' Dont block the device while the consumer code is working
                RaiseEvent InputStateChanged(Me, New InputStateEventArgs(bit, state))
            Catch ex As Exception
                DAQNaviDevices.Log.WriteError("{0} - InputStateChanged - {1}", ToString(), ex.ToString())
            End Try
        End If

    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("{0} ({1})", DeviceName, DeviceNumber)
    End Function

End Class
