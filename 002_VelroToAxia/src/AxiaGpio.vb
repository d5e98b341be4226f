''' <summary>
''' Holds the five pin states of one numbered GPIO and turns five-character state strings into
''' per-pin states. ProcessState reads each character in turn: 'H' and 'L' store High or Low and
''' raise StateChange with the GPIO number, the zero-based pin and the new state; 'h' and 'l' store
''' Unknown or Open without an event; 'x' leaves the pin as it is. A null string, a length other
''' than five, or any other character throws. An event fires on every H or L, even when the pin
''' already held that state. GetGpioStateChar maps states back to characters, with Closed giving
''' 'x', for AxiaAudioDriver's outgoing commands.
''' </summary>
Public Class AxiaGpio

    Public Const DualPins As Integer = 5

    Dim _gpioNumber As Integer
    Dim _state(0 To DualPins - 1) As GpioState

    Public Enum GpioState
        Closed
        Unknown
        High
        Low
        Open
    End Enum

    Sub New(ByVal gpioNumber As Integer, ByVal stateString As String)
        _gpioNumber = gpioNumber
        ProcessState(stateString)
    End Sub

    Public Event StateChange As EventHandler(Of AxiaGpioStateChangeEventArgs)

    Public Sub ProcessState(ByVal stateString As String)
        If stateString = Nothing Then
            Throw New ArgumentNullException("stateString")
        ElseIf stateString.Length <> DualPins Then
            Throw New ArgumentOutOfRangeException("stateString", "Must be 5 characters")
        End If

        For n As Integer = 0 To DualPins - 1
            Dim chars() As Char = stateString.ToCharArray
            Select Case chars(n)
                Case "h"c 'Unknown
                    _state(n) = GpioState.Unknown

                Case "H"c 'High
                    _state(n) = GpioState.High
                    RaiseEvent StateChange(Me, New AxiaGpioStateChangeEventArgs(_gpioNumber, n, _state(n)))

                Case "L"c 'Low
                    _state(n) = GpioState.Low
                    RaiseEvent StateChange(Me, New AxiaGpioStateChangeEventArgs(_gpioNumber, n, _state(n)))

                Case "l"c 'Open (contact open)
                    _state(n) = GpioState.Open

                Case "x"c 'Pin not requested to change
                    'Do nothing

                Case Else
                    Throw New ArgumentOutOfRangeException("stateString", String.Format("Contains unrecognised character {0}", chars(n)))
            End Select

        Next

    End Sub

    Public Shared Function GetGpioStateChar(ByVal state As VelroTo.Axia.AxiaGpio.GpioState) As Char
        Select Case state
            Case GpioState.High
                Return "H"c

            Case GpioState.Low
                Return "L"c

            Case GpioState.Unknown
                Return "h"c

            Case GpioState.Open
                Return "l"c

            Case GpioState.Closed
                Return "x"c

            Case Else
                Throw New ArgumentOutOfRangeException("state")
        End Select
    End Function

End Class
