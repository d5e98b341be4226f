Option Strict On

Imports System.Diagnostics
Imports System.Runtime.InteropServices

Public Class BringAppToFront

	<DllImport("user32.dll", EntryPoint:="BringWindowToTop", SetLastError:=True)> _
	Private Shared Function BringWindowToTop(ByVal hwnd As IntPtr) As Boolean
	End Function


	''' <summary>
	''' Looks up processes sharing this process's name, with any ".vshost" suffix removed, and
	''' raises the main window of the first one that is not this process; returns False when none is
	''' found.
	''' </summary>
	Public Shared Function BringOtherInstanceToFront() As Boolean

		Using ourselves As Process = Process.GetCurrentProcess()

			' Get the other instance of the application that is running.
			For Each p As Process In Process.GetProcessesByName(ourselves.ProcessName.Replace(".vshost", ""))
				' Returns on the first match, so when several other instances run only one window
				' is raised.
				If p.Id <> ourselves.Id Then
					Return BringWindowToTop(p.MainWindowHandle)
				End If
			Next p

		End Using

		Return False

	End Function

End Class
