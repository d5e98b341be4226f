Partial Public Class DragSourceHandler

    ''' <summary>
    ''' A drag starts once the mouse leaves the system drag rectangle centred on the press.
    ''' </summary>
    Private Sub MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        dragSize = SystemInformation.DragSize
        dragBoxFromMouseDown = New Rectangle(New Point(e.X - (dragSize.Width \ 2), e.Y - (dragSize.Height \ 2)), dragSize)
    End Sub

End Class
