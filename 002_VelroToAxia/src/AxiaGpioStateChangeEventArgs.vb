Public Class AxiaGpioStateChangeEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Number of the axia GPIO (IE: 1-16)
    ''' </summary>
    Dim _GpioNumber As Integer

    ''' <summary>
    ''' Half of the GPIO pin assuming Axia driver is set to even/odd (pair) mode.
    ''' </summary>
    Dim _Pin As Integer
    ''' <summary>
    ''' Only High or Low reach subscribers, because ProcessState raises no event for the other
    ''' states.
    ''' </summary>
    Dim _state As AxiaGpio.GpioState

    ''' <summary>
    ''' gpioNumber is the 1-based number from the device report. pin is the 0-based position (0 to
    ''' 4) in the five-character state string.
    ''' </summary>
    Sub New(ByVal gpioNumber As Integer, ByVal pin As Integer, ByVal state As AxiaGpio.GpioState)
        _GpioNumber = gpioNumber
        _Pin = pin
        _state = state
    End Sub

    ''' <summary>
    ''' Number of the axia GPIO (IE: 1-16)
    ''' </summary>
    Public ReadOnly Property GpioNumber() As Integer
        Get
            Return _GpioNumber
        End Get
    End Property

    ''' <summary>
    ''' Half of the GPIO pin assuming Axia driver is set to even/odd (pair) mode.
    ''' </summary>
    Public ReadOnly Property Pin() As Integer
        Get
            Return _Pin
        End Get
    End Property

    Public ReadOnly Property State() As AxiaGpio.GpioState
        Get
            Return _state
        End Get
    End Property
End Class
