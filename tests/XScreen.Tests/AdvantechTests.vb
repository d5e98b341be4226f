Imports System.Threading
Imports AdvantechStandIn
Imports VelroTo.Advantech

' 001 VelroTo.Advantech on the Advantech stand-in (stubs/Advantech: fake cards 0 to 2).
Public Class AdvantechTests

    <Fact>
    Public Sub DeviceListsNameTheInstalledCards()
        Dim names As String() = FakeCard.Cards.ConvertAll(Function(c) c.Name).ToArray()
        Assert.Equal(names, Devices.GetDeviceList().Values.ToArray())
        Assert.Equal(names, DAQNaviDevices.GetDeviceList().Values.ToArray())
    End Sub

    <Fact>
    Public Sub DeviceRaisesInputStateChangedOnDriverInterrupt()
        Dim received As InputStateEventArgs = Nothing
        Dim raised As New ManualResetEventSlim()
        Using device As New Device(1, "card 1")
            AddHandler device.InputStateChanged, Sub(s, e)
                                                     received = e
                                                     raised.Set()
                                                 End Sub
            FakeCard.SetInput(1, 10, True)
            Assert.True(raised.Wait(5000))
        End Using
        FakeCard.SetInput(1, 10, False)
        Assert.Equal(10, received.Index)
        Assert.True(received.Closed)

        raised.Reset()
        Using device As New Device(2, "card 2")   ' 20 inputs: the last port is part-filled
            AddHandler device.InputStateChanged, Sub(s, e)
                                                     received = e
                                                     raised.Set()
                                                 End Sub
            FakeCard.SetInput(2, 18, True)
            Assert.True(raised.Wait(5000))
        End Using
        FakeCard.SetInput(2, 18, False)
        Assert.Equal(18, received.Index)
    End Sub

    <Fact>
    Public Sub DeviceWritesOutputBitsToTheirPort()
        Using device As New Device(0, "card 0")
            device.SetOutputState(8, True)
            device.SetOutputState(13, True)
            Assert.Equal(&H21, CInt(FakeCard.Find(0).Outputs(1)))
            device.SetOutputState(8, False)
            Assert.Equal(&H20, CInt(FakeCard.Find(0).Outputs(1)))
        End Using
        Using device As New Device(2, "card 2")   ' 20 outputs: the last port is part-filled
            device.SetOutputState(19, True)
            Assert.Equal(&H8, CInt(FakeCard.Find(2).Outputs(2)))
        End Using
    End Sub

    <Fact>
    Public Sub DAQNaviDevicePollsInputsAndWritesOutputs()
        Dim received As InputStateEventArgs = Nothing
        Dim raised As New ManualResetEventSlim()
        Dim device As New DAQNaviDevice(0, "card 0")
        AddHandler device.InputStateChanged, Sub(s, e)
                                                 received = e
                                                 raised.Set()
                                             End Sub
        device.StartDevice()
        Try
            FakeCard.SetInput(0, 3, True)
            Assert.True(raised.Wait(5000))
            Assert.Equal(3, received.Index)
            Assert.True(received.Closed)
            device.SetOutputState(2, True)
            Assert.Equal(&H4, CInt(FakeCard.Find(0).Outputs(0)))
        Finally
            device.StopDevice()
            FakeCard.SetInput(0, 3, False)
        End Try
    End Sub

End Class
