''' <summary>
''' Locks, for the span of one operation, the other calls that sit on a column (a line button on the
''' column holding the call toggles its lock), so the following drop, hold or line press acts on one
''' call only. Dispose presses those buttons again to unlock them.
''' </summary>
Public Class NxLockManager
    Implements IDisposable

    Private _Nx As Nx
    ''' <summary>AldeBex session, line and column of each press made.</summary>
    Private ReadOnly _Pressed As New List(Of Integer())

    ''' <summary>
    ''' Locks the unlocked calls on column other than session's: on-air calls of that talent column,
    ''' and for column 0 the director's handset or speaker call.
    ''' </summary>
    Public Sub LockCalls(ByVal nx As Nx, ByVal session As PhonecallSession, ByVal column As Integer)
        _Nx = nx
        For Each line In nx.Lines.Values
            If line.Line Is Nothing OrElse Not line.Line.HasSession OrElse line.Line.PhonecallSession Is session Then Continue For
            If _Pressed.Exists(Function(p) p(1) = line.LineNumber) Then Continue For
            Dim node As Integer = -1
            Select Case line.ColumnState
                Case NxLine.LineState.LINE_STATE_ON_AIR
                    If line.ActiveColumn = column Then node = NX_NODEINDEX.TALENT
                Case NxLine.LineState.LINE_STATE_HANDSET, NxLine.LineState.LINE_STATE_SPEAKER
                    If column = 0 Then node = NX_NODEINDEX.DIRECTOR
            End Select
            If node < 0 Then Continue For
            nx.ProducerControl.PostLineButton(node, line.LineNumber, column)
            _Pressed.Add(New Integer() {node, line.LineNumber, column})
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In _Pressed
            If _Nx.Lines(p(1)).ColumnState <> NxLine.LineState.LINE_STATE_IDLE Then _Nx.ProducerControl.PostLineButton(p(0), p(1), p(2))
        Next
        _Pressed.Clear()
    End Sub

End Class
