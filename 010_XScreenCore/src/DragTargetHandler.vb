Imports System.ComponentModel

Public Class DragTargetHandler

	#Region " Constructors and Destructors "

		Private _Target As IDragTarget

		Private _Component As Component

	#End Region

  #Region " Methods "

		''' <summary>
		''' The constructor is private, so this is the only way to create a handler; the handler
		''' stays reachable through the event handlers it attaches to the target.
		''' </summary>
		Public Shared Function Handle(ByVal target As IDragTarget) As DragTargetHandler

			Return New DragTargetHandler(target)

		End Function

		Private Sub New(ByVal target As IDragTarget)

			' Set the data members.
			_Target = target
			' This file does not set Option Strict On, so the interface reference is cast to
			' Component at run time, and a target that is not a Component fails here with an
			' invalid cast.
			_Component = target

			' Wire up the events.
			If TypeOf _Component Is Control Then
				Dim c As Control = CType(_Component, Control)
				' WinForms raises no drag events on a control or item whose AllowDrop is False, so
				' this must be set for the handlers below to fire.
				c.AllowDrop = True
				AddHandler c.DragOver, AddressOf DragOver
				AddHandler c.DragDrop, AddressOf DragDrop
				AddHandler c.DragEnter, AddressOf DragEnter
				AddHandler c.DragLeave, AddressOf DragLeave
			ElseIf TypeOf _Component Is ToolStripItem Then
				Dim t As ToolStripItem = CType(_Component, ToolStripItem)
				t.AllowDrop = True
				AddHandler t.DragOver, AddressOf DragOver
				AddHandler t.DragDrop, AddressOf DragDrop
				AddHandler t.DragEnter, AddressOf DragEnter
				AddHandler t.DragLeave, AddressOf DragLeave
			Else
				' Any other component type is rejected after the fields are set, and no events are
				' attached.
				Throw New Exception("target is not a type of Control or ToolStripItem")
			End If

		End Sub


		''' <summary>
		''' DragEnter, DragOver and DragDrop all take the effect from the target, so the target
		''' alone decides, from the event's data, keys and position, whether a drop is accepted.
		''' </summary>
		Private Sub DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

			e.Effect = _Target.GetDragEffect(e)

		End Sub


		''' <summary>
		''' The effect is recomputed before DragDropped so the target receives arguments whose
		''' Effect matches the current drop.
		''' </summary>
		Private Sub DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

			' Get and set the drag effect.
			e.Effect = _Target.GetDragEffect(e)

			' Complete the drop on the target.
			_Target.DragDropped(e)

		End Sub


		Private Sub DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

			' Set the drop effect.
			e.Effect = _Target.GetDragEffect(e)

		End Sub


	''' <summary>
	''' DragLeave is attached but does nothing, so the target gets no notice when a drag leaves
	''' without dropping.
	''' </summary>
	Private Sub DragLeave(ByVal sender As Object, ByVal e As EventArgs)
	End Sub



  #End Region

End Class
