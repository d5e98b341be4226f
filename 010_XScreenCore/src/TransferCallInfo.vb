''' <summary>
''' Holds the virtual line and target virtual device for a call transfer, set when constructed and
''' replaceable afterwards through read-write properties.
''' </summary>
Public Class TransferCallInfo

    Private _Line As VirtualLine
    Private _TargetDevice As VirtualDevice
    Private _SourceCall As PhonecallSession

    ''' <summary>
    ''' No checks are made, so a Nothing line or device is stored exactly as given.
    ''' </summary>
    Public Sub New(ByVal line As VirtualLine, ByVal targetDevice As VirtualDevice)
        _Line = line
        _TargetDevice = targetDevice
    End Sub

    Public Property Line() As VirtualLine
        Get
            Return _Line
        End Get
        Set(ByVal Value As VirtualLine)
            _Line = Value
        End Set
    End Property

    Public Property TargetDevice() As VirtualDevice
        Get
            Return _TargetDevice
        End Get
        Set(ByVal Value As VirtualDevice)
            _TargetDevice = Value
        End Set
    End Property

End Class
