' Stand-in for the Advantech DAQNavi .NET library Automation.BDaq (InstantDiCtrl, InstantDoCtrl,
' DeviceInformation, DioFeatures, ErrorCode) as VelroTo.Advantech's DAQNavi classes use it.
' The controls read and write the FakeCard cards.
Namespace Global.Automation.BDaq

    Public Enum ErrorCode
        Success = 0
        ErrorParamOutOfRange = 1
    End Enum

    Public Class DeviceInformation
        Public Sub New(deviceNumber As Integer)
            Me.DeviceNumber = deviceNumber
        End Sub

        Public ReadOnly Property DeviceNumber As Integer

        Public ReadOnly Property Description As String
            Get
                Return FakeCard.Find(DeviceNumber).Name
            End Get
        End Property
    End Class

    Public Class DioFeatures
        Public Property ChannelCountMax As Integer
        Public Property PortCount As Integer
    End Class

    Public MustInherit Class DioCtrlBase
        Public Property SelectedDevice As DeviceInformation

        Protected ReadOnly Property Card As FakeCard
            Get
                Return FakeCard.Find(SelectedDevice.DeviceNumber)
            End Get
        End Property

        Protected MustOverride ReadOnly Property Ports As Byte()

        Public ReadOnly Property Features As DioFeatures
            Get
                Return New DioFeatures With {.PortCount = Ports.Length, .ChannelCountMax = Ports.Length * 8}
            End Get
        End Property

        Public Sub Cleanup()
            SelectedDevice = Nothing
        End Sub

        Public Sub Dispose()
            Cleanup()
        End Sub
    End Class

    Public Class InstantDiCtrl
        Inherits DioCtrlBase

        Protected Overrides ReadOnly Property Ports As Byte()
            Get
                Return Card.Inputs
            End Get
        End Property

        Public Function Read(port As Integer, ByRef data As Byte) As ErrorCode
            If port < 0 OrElse port >= Ports.Length Then Return ErrorCode.ErrorParamOutOfRange
            SyncLock Card
                data = Ports(port)
            End SyncLock
            Return ErrorCode.Success
        End Function
    End Class

    Public Class InstantDoCtrl
        Inherits DioCtrlBase

        Protected Overrides ReadOnly Property Ports As Byte()
            Get
                Return Card.Outputs
            End Get
        End Property

        Public ReadOnly Property SupportedDevices As List(Of DeviceInformation)
            Get
                Return FakeCard.Cards.ConvertAll(Function(c) New DeviceInformation(c.Number))
            End Get
        End Property

        Public Function Write(port As Integer, data As Byte) As ErrorCode
            If port < 0 OrElse port >= Ports.Length Then Return ErrorCode.ErrorParamOutOfRange
            SyncLock Card
                Ports(port) = data
            End SyncLock
            Return ErrorCode.Success
        End Function
    End Class

End Namespace
