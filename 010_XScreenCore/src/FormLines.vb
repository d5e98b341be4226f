' Shows one visual line per line the call provider reports, and keeps those lines' timers and
' colours up to date. The constructor stores the callbacks and dockable bar it is given and reads
' the MaxLines and ShowAllLines layout settings. Provider events can arrive off the UI thread, so
' LineAdded and LinesCleared are marshalled onto the form's thread before the list of lines
' changes. Two timers drive the display: one refreshes each line's elapsed time, and the other
' steps a shared ringing colour. Callers reach a line by its 1-based number through GetLine or by
' the Lines list.
Imports System.Windows.Forms.Design
Imports System.Collections.Generic
Imports PhoneBOX.Audio
Imports VelroTo.Common
Imports VelroTo.Common.Log
Imports VelroTo.Common.My.Resources

Public Class FormLines

    Public Sub New(ByVal lineClicked As EventHandler(Of Windows.Forms.MouseEventArgs), _
                    ByVal dropCall As EventHandler(Of PhonecallSessionGuidEventArgs), _
                    ByVal lockCall As EventHandler(Of PhonecallSessionGuidEventArgs), _
                   ByVal dial As EventHandler(Of PhoneBOX.Audio.DialEventArgs), _
                   ByVal lineActive As EventHandler(Of System.EventArgs), _
                   ByVal dockableBar As DockableBarSolo)
        InitializeComponent()

        _LineClicked = lineClicked
        _DockableBar = dockableBar

        _DropCall = dropCall
        _LockCall = lockCall
        _Dial = dial
        _LineActive = lineActive

        ' MaxLines defaults to 12; ShowAllLines is read as text, so any value that is neither
        ' "True" nor "False" makes Convert.ToBoolean throw while the form is being built.
        _maxLines = Settings.IniFile.GetIniSetting(SettingsInifile, "layout", "MaxLines", 12)
        _showUnavailable = Convert.ToBoolean((Settings.IniFile.GetIniSetting(SettingsInifile, "layout", "ShowAllLines", "True")))
    End Sub

    Private WithEvents _DockableBar As DockableBarSolo
    Private _Lines As New List(Of VisualLine)
    Private _DropCall As EventHandler(Of PhonecallSessionGuidEventArgs)
    Private _LockCall As EventHandler(Of PhonecallSessionGuidEventArgs)
    Private _LineActive As EventHandler(Of System.EventArgs)
    Private _Dial As EventHandler(Of PhoneBOX.Audio.DialEventArgs)

    Private _maxLines As Integer
    Private _showUnavailable As Boolean

    Private _LineClicked As EventHandler(Of Windows.Forms.MouseEventArgs)
    Private WithEvents _CallProvider As CallProvider

    Public Property CallProvider() As CallProvider
        Get
            Return _CallProvider
        End Get
        Set(ByVal value As CallProvider)
            _CallProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Invoke runs AddLine synchronously on the form's thread, so the line list and its controls
    ''' are only changed on the UI thread, and the provider waits until the line exists.
    ''' </summary>
    Public Sub _CallProvider_LineAdded(ByVal sender As Object, ByVal e As LineEventArgs) Handles _CallProvider.LineAdded

        General.WriteVerbose("Adding visual line")
        If InvokeRequired Then
            Me.Invoke(New AddLineDelegate(AddressOf Me.AddLine), e)
        Else
            Me.AddLine(e)
        End If

    End Sub

    ''' <summary>
    ''' Highlights the held line that has waited longest. longestTime starts at Now, so any held or
    ''' held_screened line qualifies. The &lt;= means a tie goes to the later line in the list. For
    ''' example, with lines held since 10:00 and 10:05, the 10:00 line gets a white time label and
    ''' every other label is reset to transparent. With no held lines, all labels are transparent.
    ''' </summary>
    Private Sub CheckLongestHeld(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim longest As VisualLine = Nothing
        Dim longestTime As DateTime = Now
        For Each visualLine As VisualLine In Me._Lines
            If (visualLine.VirtualLine.State = VirtualLine.LineState.held Or _
                visualLine.VirtualLine.State = VirtualLine.LineState.held_screened) AndAlso _
                    visualLine.SessionStateChangeTime <= longestTime Then
                longest = visualLine
                longestTime = visualLine.SessionStateChangeTime
            End If
        Next

        For Each visualLine As VisualLine In Me._Lines
            If Not (longest Is Nothing) AndAlso visualLine Is longest Then
                visualLine.LabelTime.BackColor = Color.White

            Else
                visualLine.LabelTime.BackColor = Color.Transparent
            End If
        Next

    End Sub

    ''' <summary>
    ''' For example, lineNumber 1 reads index 0, while 0 or a number above the count throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function GetLine(ByVal lineNumber As Integer) As VisualLine
        'NOTE: this line number is the human readable one (label line numbers), not the zero index of the _lines
        Return _Lines(lineNumber - 1)
    End Function

    Public ReadOnly Property Lines() As List(Of VisualLine)
        Get
            Return Me._Lines
        End Get
    End Property


    Private Delegate Sub AddLineDelegate(ByVal e As LineEventArgs)

    Public Sub _CallProvider_LinesCleared(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CallProvider.LinesCleared

        ' The check skips the Invoke once the form is disposed, because Invoke on a disposed
        ' control throws.
        If Not IsDisposed Then
            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(AddressOf Me.RemoveLines))
            Else
                Me.RemoveLines()
            End If
        End If

    End Sub

    ''' <summary>
    ''' sender must be a VirtualDevice or DirectCast throws. A line takes the device's current
    ''' active colour only when its session GUID matches one of the sessions held by that device.
    ''' </summary>
    Public Sub Device_FaderStateChanged(ByVal sender As Object, ByVal e As FaderStateChangedEventArgs)
        Dim device As VirtualDevice = DirectCast(sender, VirtualDevice)
        For Each visualLine As VisualLine In Lines
            If visualLine.VirtualLine.HasSession Then
                For Each phoneCallsession As PhonecallSession In device.PhonecallSessions.Values
                    If (phoneCallsession.PhonecallSessionGuid = visualLine.VirtualLine.PhonecallSession.PhonecallSessionGuid) Then
                        visualLine.VirtualLine.SetActiveColour(device.ActiveColourCurrent, device.GUID, device.LocalDevice)
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub Timer_LineTime_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_LineTime.Tick
        ' An exception ends this tick's pass over the remaining lines, but it is logged instead of
        ' escaping the timer handler, and the next tick tries again.
        Try
            For Each visualLine As VisualLine In Me._Lines
                visualLine.UpdateTime()
            Next
        Catch ex As Exception
            General.WriteError("Timer_LineTime_Tick - {0}", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Step counter for the ring flash. It cycles 0 to 4, which gives the pattern blue, blue,
    ''' yellow, blue, blue and then repeats.
    ''' </summary>
    Dim RingInTick As Integer

    Private Sub Timer_LineRing_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_LineRing.Tick
        Try

            Dim ringColour As Color = Color.DeepSkyBlue
            Select Case RingInTick
                Case 0, 1
                    ringColour = Color.DeepSkyBlue
                Case 2
                    ringColour = Color.Yellow
                Case 3, 4
                    ringColour = Color.DeepSkyBlue
                Case Else
                    ringColour = Color.Yellow
            End Select

            For Each visualLine As VisualLine In Me._Lines
                ' Every line receives the colour, whatever its state, so all lines flash in step.
                visualLine.RingingInColour = ringColour
            Next

            RingInTick += 1
            ' The counter wraps back to 0 after reaching 5, which keeps it in the 0 to 4 cycle.
            If RingInTick >= 5 Then
                RingInTick = 0
            End If

        Catch ex As Exception
            General.WriteError("Timer_LineRing_Tick - {0}", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The form takes the dockable bar's cursor, so a cursor set on the bar also shows over this
    ''' form.
    ''' </summary>
    Private Sub _DockableBar_CursorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DockableBar.CursorChanged
        Me.Cursor = _DockableBar.Cursor
    End Sub

End Class
