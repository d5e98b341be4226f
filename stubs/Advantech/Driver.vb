' Stand-in for the Advantech ADSAPI32 legacy driver API (the DRV_* functions and structures that
' VelroTo.Advantech's Device and Devices call through P/Invoke). It works on the FakeCard cards.
Namespace Global.VelroTo.Advantech

    Public NotInheritable Class Driver

        Private Sub New()
        End Sub

        <StructLayout(LayoutKind.Sequential)>
        Public Structure PT_DEVLIST
            Public dwDeviceNum As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=50)>
            Public szDeviceName As Byte()

            Public Sub Initialize()
                ReDim szDeviceName(49)
            End Sub
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure DEVFEATURES
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
            Public szDriverVer As Byte()
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)>
            Public szDriverName As Byte()
            Public usMaxDIChl As UShort
            Public usMaxDOChl As UShort
        End Structure

        Public Structure PT_DeviceGetFeatures
            Public Buffer As IntPtr
            Public Size As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure PT_EnableEvent
            Public EventType As UShort
            Public Enabled As UShort
            Public Count As UShort
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure PT_CheckEvent
            Public EventType As IntPtr
            Public Milliseconds As Integer
        End Structure

        Private Shared ReadOnly Messages As String() = {"Success", "Device not found", "Invalid device handle",
            "Port out of range", "Event not enabled", "Buffer too small"}
        Private Const ErrNoDevice = 1, ErrHandle = 2, ErrPort = 3, ErrEvent = 4, ErrBuffer = 5
        Private Const EventTimeout As Short = &HFFFFS

        Private Shared ReadOnly Opened As New Dictionary(Of IntPtr, FakeCard)
        Private Shared lastHandle As Integer

        Private Shared Function Card(handle As IntPtr) As FakeCard
            SyncLock Opened
                Dim c As FakeCard = Nothing
                Opened.TryGetValue(handle, c)
                Return c
            End SyncLock
        End Function

        Public Shared Function DRV_DeviceGetList(buffer As IntPtr, maxEntries As Short, ByRef outEntries As Short) As Integer
            outEntries = CShort(Math.Min(maxEntries, FakeCard.Cards.Count))
            For i As Integer = 0 To outEntries - 1
                Dim item As New PT_DEVLIST With {.dwDeviceNum = FakeCard.Cards(i).Number}
                item.Initialize()
                Dim name As Byte() = Text.Encoding.Default.GetBytes(FakeCard.Cards(i).Name)
                Array.Copy(name, item.szDeviceName, Math.Min(name.Length, 49))
                Marshal.StructureToPtr(item, IntPtr.Add(buffer, i * Marshal.SizeOf(GetType(PT_DEVLIST))), False)
            Next
            Return 0
        End Function

        Public Shared Function DRV_DeviceGetNumOfList(ByRef count As Short) As Integer
            count = CShort(FakeCard.Cards.Count)
            Return 0
        End Function

        Public Shared Function DRV_GetErrorMessage(code As Integer, ByRef message As String) As Integer
            message = If(code >= 0 AndAlso code < Messages.Length, Messages(code), "Unknown error " & code)
            Return 0
        End Function

        Public Shared Function DRV_DeviceOpen(deviceNumber As Integer, ByRef handle As IntPtr) As Integer
            Dim c As FakeCard = FakeCard.Find(deviceNumber)
            If c Is Nothing Then Return ErrNoDevice
            SyncLock Opened
                lastHandle += 1
                handle = New IntPtr(lastHandle)
                Opened.Add(handle, c)
            End SyncLock
            Return 0
        End Function

        Public Shared Function DRV_DeviceClose(handle As IntPtr) As Integer
            Dim c As FakeCard = Card(handle)
            If c Is Nothing Then Return ErrHandle
            SyncLock Opened
                Opened.Remove(handle)
            End SyncLock
            SyncLock c
                Monitor.PulseAll(c)
            End SyncLock
            Return 0
        End Function

        Public Shared Function DRV_DeviceGetFeatures(handle As IntPtr, ByRef p As PT_DeviceGetFeatures) As Integer
            Dim c As FakeCard = Card(handle)
            If c Is Nothing Then Return ErrHandle
            If p.Size < Marshal.SizeOf(GetType(DEVFEATURES)) Then Return ErrBuffer
            Dim f As New DEVFEATURES With {.szDriverVer = New Byte(7) {}, .szDriverName = New Byte(15) {},
                .usMaxDIChl = CUShort(c.InputChannels), .usMaxDOChl = CUShort(c.OutputChannels)}
            Text.Encoding.ASCII.GetBytes("1.0", 0, 3, f.szDriverVer, 0)
            Text.Encoding.ASCII.GetBytes("FakeCard", 0, 8, f.szDriverName, 0)
            Marshal.StructureToPtr(f, p.Buffer, False)
            Return 0
        End Function

        Public Shared Function DRV_ReadPorts(handle As IntPtr, portStart As Integer, portCount As Integer, buffer As IntPtr) As Integer
            Dim c As FakeCard = Card(handle)
            If c Is Nothing Then Return ErrHandle
            If portStart < 0 OrElse portCount < 0 OrElse portStart + portCount > c.Inputs.Length Then Return ErrPort
            SyncLock c
                Marshal.Copy(c.Inputs, portStart, buffer, portCount)
            End SyncLock
            Return 0
        End Function

        Public Shared Function DRV_WritePorts(handle As IntPtr, portStart As Integer, portCount As Integer, buffer As IntPtr) As Integer
            Dim c As FakeCard = Card(handle)
            If c Is Nothing Then Return ErrHandle
            If portStart < 0 OrElse portCount < 0 OrElse portStart + portCount > c.Outputs.Length Then Return ErrPort
            SyncLock c
                Marshal.Copy(buffer, c.Outputs, portStart, portCount)
            End SyncLock
            Return 0
        End Function

        Public Shared Function DRV_EnableEvent(handle As IntPtr, p As IntPtr) As Integer
            Dim c As FakeCard = Card(handle)
            If c Is Nothing Then Return ErrHandle
            Dim e As PT_EnableEvent = DirectCast(Marshal.PtrToStructure(p, GetType(PT_EnableEvent)), PT_EnableEvent)
            SyncLock c
                c.EventEnabled = e.Enabled <> 0
                Monitor.PulseAll(c)
            End SyncLock
            Return 0
        End Function

        ''' <summary>Waits up to Milliseconds for an input interrupt and writes its code, or &amp;HFFFF on time-out, to EventType.</summary>
        Public Shared Function DRV_CheckEvent(handle As IntPtr, p As IntPtr) As Integer
            Dim c As FakeCard = Card(handle)
            If c Is Nothing Then Return ErrHandle
            Dim e As PT_CheckEvent = DirectCast(Marshal.PtrToStructure(p, GetType(PT_CheckEvent)), PT_CheckEvent)
            SyncLock c
                If c.EventEnabled AndAlso c.InterruptCode < 0 Then Monitor.Wait(c, e.Milliseconds)
                If Not c.EventEnabled OrElse Card(handle) Is Nothing Then Return ErrEvent
                Marshal.WriteInt16(e.EventType, If(c.InterruptCode < 0, EventTimeout, CShort(c.InterruptCode)))
                c.InterruptCode = -1
            End SyncLock
            Return 0
        End Function

    End Class

End Namespace
