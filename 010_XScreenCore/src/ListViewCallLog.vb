Imports System.Runtime.CompilerServices

''' <summary>
''' The call log's list (rows are ListViewItemCallLog). Besides the row icon, a cell can carry an
''' image from SmallImageList (the recording icon in the audio column), drawn at the left of the
''' cell in place of the default drawing.
''' </summary>
Public Class ListViewCallLog
    Inherits ListView

    ''' <summary>
    ''' Image index per cell; the table holds its cells weakly, so rows removed from the list take
    ''' their entries with them.
    ''' </summary>
    Private ReadOnly _SubItemImages As New ConditionalWeakTable(Of ListViewItem.ListViewSubItem, Object)

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

    Public Sub AddIconToSubitem(ByVal itemIndex As Integer, ByVal subItemIndex As Integer, ByVal imageIndex As Integer)
        Dim cell As ListViewItem.ListViewSubItem = Me.Items(itemIndex).SubItems(subItemIndex)
        _SubItemImages.Remove(cell)
        _SubItemImages.Add(cell, imageIndex)
        Me.Invalidate(cell.Bounds)
    End Sub

    Protected Overrides Sub OnDrawSubItem(ByVal e As DrawListViewSubItemEventArgs)
        MyBase.OnDrawSubItem(e)
        Dim imageIndex As Object = Nothing
        If Me.SmallImageList Is Nothing OrElse Not _SubItemImages.TryGetValue(e.SubItem, imageIndex) _
            OrElse CInt(imageIndex) >= Me.SmallImageList.Images.Count Then Return

        e.DrawDefault = False
        If e.Item.Selected Then
            e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
        Else
            e.DrawBackground()
        End If
        Dim size As Integer = Math.Min(Me.SmallImageList.ImageSize.Height, e.Bounds.Height)
        e.Graphics.DrawImage(Me.SmallImageList.Images(CInt(imageIndex)), e.Bounds.X + 2, e.Bounds.Y + (e.Bounds.Height - size) \ 2, size, size)
    End Sub

End Class
