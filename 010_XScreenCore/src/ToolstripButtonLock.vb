' Provides hang-up and lock toolstrip buttons that act on a call dropped onto them. The shared
' base class accepts a dragged VisualLine or VisualDevice.CallOnDevice. While dragging,
' GetDragEffect accepts a line that is active, held, held_screened or active_locked, or a device
' entry that has a call. It then gives the source the button's cursor and returns Scroll; anything
' else gets None. On drop, DragDropped rechecks the source and calls the matching OnDraggedDropped
' overload, which each button turns into its own event carrying the call's session guid.
Imports System.Windows.Forms

Friend Class ToolstripButtonHangup
    Inherits ToolStripButtonWithDrag
    Public Event DropCall As EventHandler(Of PhonecallSessionGuidEventArgs)

    Public Sub New()
        ' Registers the button with both the drag-source and drag-target handlers.
        DragSourceHandler.Handle(Me)
        DragTargetHandler.Handle(Me)
    End Sub

    Protected Overrides Sub OnDraggedDropped(ByVal source As VisualLine)
        ' A line is identified by the session guid of its current phone call session.
        RaiseEvent DropCall(Me, New PhonecallSessionGuidEventArgs(source.VirtualLine.PhonecallSession.PhonecallSessionGuid))
    End Sub

    Protected Overrides Sub OnDraggedDropped(ByVal source As VisualDevice.CallOnDevice)
        RaiseEvent DropCall(Me, New PhonecallSessionGuidEventArgs(source.Phonecall.PhonecallSessionGuid))
    End Sub

    Protected Overrides ReadOnly Property DragCursor() As System.Windows.Forms.Cursor
        Get
            Return Globals.hangUpCursor
        End Get
    End Property
End Class

Friend Class ToolstripButtonLock
    Inherits ToolStripButtonWithDrag
    Public Event LockCall As EventHandler(Of PhonecallSessionGuidEventArgs)

    Public Sub New()
        DragSourceHandler.Handle(Me)
        DragTargetHandler.Handle(Me)
    End Sub

    Protected Overrides Sub OnDraggedDropped(ByVal source As VisualLine)
        RaiseEvent LockCall(Me, New PhonecallSessionGuidEventArgs(source.VirtualLine.PhonecallSession.PhonecallSessionGuid))
    End Sub

    Protected Overrides Sub OnDraggedDropped(ByVal source As VisualDevice.CallOnDevice)
        RaiseEvent LockCall(Me, New PhonecallSessionGuidEventArgs(source.Phonecall.PhonecallSessionGuid))
    End Sub

    Protected Overrides ReadOnly Property DragCursor() As System.Windows.Forms.Cursor
        Get
            Return Globals.lockCursor
        End Get
    End Property
End Class

''' <summary>
''' Subclasses only supply the two drop overloads and a cursor; all drag checks are made here.
''' </summary>
Friend MustInherit Class ToolStripButtonWithDrag
    Inherits ToolStripButton
    Implements IDragSource, IDragTarget

    Public Function CanDrag() As Boolean Implements IDragSource.CanDrag
        Return True
    End Function

    Public Sub DragComplete(ByVal dropEffect As System.Windows.Forms.DragDropEffects) Implements IDragSource.DragComplete
    End Sub

    Public Function GetDragData(ByVal source As Object) As Object Implements IDragSource.GetDragData
        ' The drag payload is the button itself; CanDrag always allows dragging and DragComplete
        ' does nothing afterwards.
        Return Me
    End Function

    Public Sub DragDropped(ByVal e As System.Windows.Forms.DragEventArgs) Implements IDragTarget.DragDropped
        If e.Data.GetDataPresent(GetType(VisualLine)) Then
            Dim source As VisualLine = CType(e.Data.GetData(GetType(VisualLine)), VisualLine)
            ' At drop time only an idle line is rejected; GetDragEffect has already limited which
            ' states show as droppable.
            If (source.VirtualLineCachedState = VirtualLine.LineState.idle) Then Exit Sub
            OnDraggedDropped(source)
        ElseIf e.Data.GetDataPresent(GetType(VisualDevice.CallOnDevice)) Then
            Dim source As VisualDevice.CallOnDevice = CType(e.Data.GetData(GetType(VisualDevice.CallOnDevice)), VisualDevice.CallOnDevice)
            ' A device entry with no call is ignored.
            If (source.Phonecall Is Nothing) Then Exit Sub
            OnDraggedDropped(source)
        End If
    End Sub
    Protected MustOverride Sub OnDraggedDropped(ByVal source As VisualLine)
    Protected MustOverride Sub OnDraggedDropped(ByVal source As VisualDevice.CallOnDevice)

    Public Function GetDragEffect(ByVal e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects Implements IDragTarget.GetDragEffect
        If e.Data.GetDataPresent(GetType(VisualLine)) Then
            Dim source As VisualLine = CType(e.Data.GetData(GetType(VisualLine)), VisualLine)
            Select Case source.VirtualLineCachedState
                Case VirtualLine.LineState.active, VirtualLine.LineState.held, VirtualLine.LineState.held_screened, VirtualLine.LineState.active_locked
                    source.DragCursor = DragCursor
                    ' Scroll is the effect returned to accept the drop, and the dragged source
                    ' takes this button's cursor.
                    Return DragDropEffects.Scroll
            End Select
        ElseIf e.Data.GetDataPresent(GetType(VisualDevice.CallOnDevice)) Then
            Dim source As VisualDevice.CallOnDevice = CType(e.Data.GetData(GetType(VisualDevice.CallOnDevice)), VisualDevice.CallOnDevice)
            If Not source.Phonecall Is Nothing Then
                source.DragCursor = DragCursor
                Return DragDropEffects.Scroll
            End If
        End If
        Return DragDropEffects.None
    End Function

    Protected MustOverride ReadOnly Property DragCursor() As Cursor
End Class
