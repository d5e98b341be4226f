Imports System.ComponentModel

Partial Public Class DragSourceHandler

	#Region " Methods "

		Public Shared Function Handle(ByVal source As IDragSource) As DragSourceHandler

			Return New DragSourceHandler(source)

		End Function


		Private Sub New(ByVal source As IDragSource)

			' Set the data members.
			_Source		= source
			_Component	= source

			If TypeOf _Component Is Control Then
				' Wire up the events.
				With CType(_Component, Control)
					AddHandler .MouseDown,	AddressOf MouseDown
					AddHandler .MouseMove,	AddressOf MouseMove
					AddHandler .MouseUp,	AddressOf MouseUp
					AddHandler .GiveFeedback,	AddressOf GiveFeedback
				End with
			ElseIf TypeOf _Component Is ToolStripItem Then
				' Wire up the events.
				With CType(_Component, ToolStripItem)
					AddHandler .MouseDown,	AddressOf MouseDown
					AddHandler .MouseMove,	AddressOf MouseMove
					AddHandler .MouseUp,	AddressOf MouseUp
					AddHandler .GiveFeedback,	AddressOf GiveFeedback
				End with
			Else
				Throw New Exception("source is not a type of Control or ToolStripItem")
			End If


		End Sub

	#End Region

	#Region " Constructors and Destructors "

		Private _Source As IDragSource

		Friend Sub MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

			If ((e.Button And MouseButtons.Left) = MouseButtons.Left) AndAlso _
				((dragBoxFromMouseDown <> Rectangle.Empty) And _
				Not dragBoxFromMouseDown.Contains(e.X, e.Y)) Then
				' Get the drag data - this code might be moved to another event, as
				' it doesn't need to be called multiple times if the user doesn't have
				' the the mouse button in yet. Can also be moved to the start of the
				' drag drop looop, so it is only called when the user is really trying
				' to drag data.
				_DragData = _Source.GetDragData(sender)
				' If we have data, start the drag and drop loop.
				If (_DragData IsNot Nothing) Then
					Dim de As DragDropEffects
					' Start the drag drop loop.
					If TypeOf _Component Is Control Then
						de = CType(_Component, Control).DoDragDrop(_DragData, DragDropEffects.All)
					ElseIf TypeOf _Component Is ToolStripItem Then
						de = CType(_Component, ToolStripItem).DoDragDrop(_DragData, DragDropEffects.All)
					End If
					' Check that the drag was completed.
					If (de <> DragDropEffects.None) Then
						' Complete the drag.
						_Source.DragComplete(de)
					End If
					' Set the data to null, to make sure people don't try to drop
					' it somewhere else.
					_DragData = Nothing
				End If
			End If

		End Sub


		Private Sub MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
			dragBoxFromMouseDown = Rectangle.Empty
		End Sub


		Private Sub GiveFeedback(ByVal sender As Object, ByVal e As GiveFeedbackEventArgs)

			' If we don't use default cursors, then change the cursor to 
			' the cursor based on the drag and drop effect.
			e.UseDefaultCursors = False

			' set cursor state
			If ((e.Effect And DragDropEffects.All) = DragDropEffects.All) Then
				If (TypeOf _DragData Is PhonecallRecord) Then
					Cursor.Current = Globals.dialCursor
				ElseIf (TypeOf _DragData Is ListViewItemDirectory) Then
					Cursor.Current = Globals.dialCursor
				Else
					Cursor.Current = Cursors.No
				End If
			ElseIf ((e.Effect And DragDropEffects.Move) = DragDropEffects.Move) Then
				Cursor.Current = Globals.routeCursor
			ElseIf ((e.Effect And DragDropEffects.Copy) = DragDropEffects.Copy) Then
				Cursor.Current = Globals.routeCursor
			ElseIf ((e.Effect And DragDropEffects.Scroll) = DragDropEffects.Scroll) Then
				If (TypeOf _DragData Is VisualLine) Then
					Dim line As VisualLine = CType(_DragData, VisualLine)
					Cursor.Current = line.DragCursor
				ElseIf (TypeOf _DragData Is VisualDevice.CallOnDevice) Then
					Dim callOnDevice As VisualDevice.CallOnDevice = CType(_DragData, VisualDevice.CallOnDevice)
					Cursor.Current = callOnDevice.DragCursor
				ElseIf TypeOf _DragData Is ToolstripButtonLock Then
					Cursor.Current = Globals.lockCursor
			Else
					Cursor.Current = Globals.hangUpCursor
				End If
			ElseIf ((e.Effect And DragDropEffects.Link) = DragDropEffects.Link) Then
				Cursor.Current = Globals.routeCursor
			Else
				Cursor.Current = Cursors.No
			End If


		End Sub


	#End Region

	#Region " Methods "

		Private Shared dragSize As Size

		Private dragBoxFromMouseDown As Rectangle
		Private _Component As Component
		Private _DragData As Object

	#End Region

End Class
