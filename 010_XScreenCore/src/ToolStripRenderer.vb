''' <summary>
''' http://www.codeproject.com/Articles/14844/Visible-menu-StatusBar-and-other-Separators
''' </summary>
Public Class ToolStripRenderer
    Inherits ToolStripProfessionalRenderer

    Protected Overrides Sub OnRenderSeparator(ByVal e As ToolStripSeparatorRenderEventArgs)
        ' Draws the resource image unscaled at the separator's top-left instead of the default
        ' line; Using disposes each loaded copy.
        Using separatorImage As System.Drawing.Image = My.Resources.toolbar_separator
            e.Graphics.DrawImage(separatorImage, 0, 0)
        End Using
    End Sub
End Class
