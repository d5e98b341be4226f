''' <summary>
''' Defines input state change event arguments.
''' </summary>
Public Class InputStateEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Index of the input.
    ''' </summary>
    Public ReadOnly Index As Integer

    ''' <summary>
    ''' True, if switch is closed. False, if it is open.
    ''' </summary>
    Public ReadOnly Closed As Boolean

    ''' <summary>
    ''' Initializes a new instance of the class.
    ''' </summary>
    ''' <param name="index">Index of the input.</param>
    ''' <param name="closed">True, if switch is closed. False, if it is open.</param>
    Public Sub New(index As Integer, closed As Boolean)
        ' VB names ignore case, so the parameter hides the field; without Me. the assignment
        ' would only rewrite the parameter.
        Me.Index = index
        ' ReadOnly fields can be set only in the constructor, so event handlers cannot change
        ' the state they receive.
        Me.Closed = closed
    End Sub

End Class
