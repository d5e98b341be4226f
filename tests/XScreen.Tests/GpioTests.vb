Imports System.ComponentModel
Imports System.Drawing
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports AdvantechStandIn
Imports AxiaStandIn
Imports VelroTo.Common.Settings
Imports XScreen.Core

<CollectionDefinition("GPIO", DisableParallelization:=True)>
Public Class GpioCollection
End Class

''' <summary>
''' 010's GPIO remote interfaces on a minimal call provider: AdvantechGPIRemoteInterface on the Advantech
''' stand-in's card 1, ElementRemoteInterface through 002's AxiaAudioDriver on the Axia stand-in at
''' 127.0.0.93:93. Run alone: they share the fake cards with AdvantechTests and set the licence context.
''' </summary>
<Collection("GPIO")>
Public Class GpioTests



    Private Class KeyContext
        Inherits LicenseContext
        Public Overrides Function GetSavedLicenseKey(type As Type, resourceAssembly As Assembly) As String
            Return If(type Is GetType(VelroTo.Axia.AxiaAudioDriver), "test key", Nothing)
        End Function
    End Class

    Private ReadOnly _Provider As New TestProvider()
    Private ReadOnly _Line As New VirtualLine("P", 1, "Line 1", "", 0, IPAddress.Loopback, 0, 0, Nothing, False, True)
    Private ReadOnly _Device As New VirtualDevice(Color.Red, Guid.Empty, 1, "", 2, VirtualDevice.DeviceTypes.Hybrid)

    Public Sub New()
        ' The test ini and SQL stand-in, written before the program's Globals and data classes first read them.
        TestSupport.Start()
        _Provider.Lines.Add(_Line.GUID, _Line)
        _Provider.Devices.Add(_Device.GUID, _Device)
    End Sub

    ''' <summary>Makes one of 010's Friend remote interfaces, hooked to the provider.</summary>
    Private Function Hook(name As String, ParamArray args As Object()) As Object
        Return Activator.CreateInstance(GetType(CallProvider).Assembly.GetType("XScreen.Core." & name), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, New Object() {_Provider}.Concat(args).ToArray(), Nothing)
    End Function

    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Assert.True(SpinWait.SpinUntil(condition, 5000))
    End Sub

    <Fact>
    Public Sub AdvantechInputsAnswerAndDropTheDevicesCall()
        Dim answered As New ManualResetEventSlim(), dropped As Guid
        AddHandler _Device.AnswerNext, Sub(g) answered.Set()
        AddHandler _Device.DropCall, Sub(g) dropped = g
        Dim gpio As IDisposable = Hook("AdvantechGPIRemoteInterface", 1, "card 1")
        Try
            FakeCard.SetInput(1, 0, True)
            Assert.True(answered.Wait(5000))
            _Line.AddSession(New TestSession(True))
            _Device.AddSession(_Line, True)
            FakeCard.SetInput(1, 4, True)
            WaitFor(Function() dropped = _Line.PhonecallSession.PhonecallSessionGuid)
        Finally
            gpio.Dispose()
            FakeCard.SetInput(1, 0, False)
            FakeCard.SetInput(1, 4, False)
        End Try
    End Sub

    ''' <summary>Hooked before the line arrives, as on a buddy, whose lines come from the master after the hook.</summary>
    <Fact>
    Public Sub AdvantechOutputsShowRingingAndDeviceCalls()
        Dim outputs As Byte() = FakeCard.Find(1).Outputs
        _Provider.Lines.Clear()
        Using gpio As IDisposable = Hook("AdvantechGPIRemoteInterface", 1, "card 1")
            _Provider.OnLineAdded(New LineEventArgs(_Line, Nothing))
            _Line.AddSession(New TestSession(False))
            Assert.Equal(&H10, CInt(outputs(0)))   ' output 4: provider 0 ringing
            _Device.AddSession(_Line, True)
            Assert.Equal(&H11, CInt(outputs(0)))   ' output 0: device 0 in a call
            _Device.RemoveSession(_Line)
            _Line.RemoveSession()
            Assert.Equal(0, CInt(outputs(0)))
        End Using

        _Provider.Lines.Add(_Line.GUID, _Line)
        _Line.AddSession(New TestSession(False))
        Using gpio As IDisposable = Hook("AdvantechGPIRemoteInterface", 1, "card 1")   ' hooked while the line rings
            Assert.Equal(&H10, CInt(outputs(0)))
            _Line.RemoveSession()
        End Using
    End Sub

    <Fact>
    Public Sub ElementFaderStartAnswersAndPinsShowCalls()
        Dim answered As New ManualResetEventSlim()
        AddHandler _Device.AnswerNext, Sub(g) answered.Set()
        Using node As New GpioNode(IPAddress.Parse("127.0.0.93"), 93, {101})
            Dim saved As LicenseContext = LicenseManager.CurrentContext
            LicenseManager.CurrentContext = New KeyContext()
            IniFile.SaveIniSetting(Globals.SettingsInifile, "element", "startButton", "1")
            Dim element As Object
            Try
                element = Hook("ElementRemoteInterface", IPAddress.Parse("127.0.0.93"))
            Finally
                LicenseManager.CurrentContext = saved
                IniFile.SaveIniSetting(Globals.SettingsInifile, "element", "startButton", "0")
            End Try
            Using CType(element, IDisposable)
                element.AddChannelDeviceMap(101, 0)
                _Line.AddSession(New TestSession(False))
                WaitFor(Function() node.State("GPI", 101) = "hlhhh")   ' pin 1 Low: calls ringing

                node.Apply("GPO 101 Lxxxx")                           ' the console's fader start
                Assert.True(answered.Wait(5000))
                Assert.False(_Device.FaderClosed)

                _Device.AddSession(_Line, True)
                WaitFor(Function() node.State("GPI", 101) = "llhhh")   ' pin 0 Low: device in a call
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SettingsPageShowsTheAdvantechDevice()
        Using dialog As New DialogSettings()
            Assert.Equal(FakeCard.Cards(0).Name, dialog.Controls.Find("LabelAdvantechDevice", True).Single().Text)
        End Using
    End Sub

End Class
