Partial Class FormLines

    ''' <summary>
    ''' Shows a provider line, up to MaxLines; an unavailable line only with ShowAllLines.
    ''' </summary>
    Private Sub AddLine(ByVal e As LineEventArgs)
        If _Lines.Count >= _maxLines OrElse (Not _showUnavailable AndAlso Not e.VirtualLine.Available) Then Exit Sub
        Dim visualLine As New VisualLine(e.VirtualLine)
        AddHandler visualLine.Clicked, _LineClicked
        AddHandler visualLine.DropCall, _DropCall
        AddHandler visualLine.LockCall, _LockCall
        AddHandler visualLine.Dial, _Dial
        AddHandler visualLine.LineActive, _LineActive
        AddHandler visualLine.VisualChanged, AddressOf CheckLongestHeld
        _Lines.Add(visualLine)
        FlowLayoutPanelLines.Controls.Add(visualLine)
        _DockableBar.AddLine(visualLine)
    End Sub

    Public Sub RemoveLines()
        For Each visualLine As VisualLine In _Lines
            FlowLayoutPanelLines.Controls.Remove(visualLine)
            visualLine.Dispose()
        Next
        _Lines.Clear()
        _DockableBar.RemoveLines()
    End Sub

End Class
