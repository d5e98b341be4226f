Public Class ClockDock

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private WithEvents _CallProvider As CallProvider
    Private Delegate Sub ShowChatDelegate(ByVal e As ChatEventArgs)
    Dim _ShowChat As New ShowChatDelegate(AddressOf ShowChat)

    ''' <summary>
    ''' Because the field is declared WithEvents, assigning it also moves the ChatReceived handler
    ''' to the new provider; the control stays disabled until a provider is set.
    ''' </summary>
    Public Property CallProvider() As CallProvider
        Get
            Return _CallProvider
        End Get
        Set(value As CallProvider)
            _CallProvider = value
            Enabled = _CallProvider IsNot Nothing
        End Set
    End Property

    ''' <summary>
    ''' When _CountdownTo is Nothing, the date strip shows today's date; when it has a value, it
    ''' shows the countdown and this text.
    ''' </summary>
    Private _CountdownText As String
    Private _CountdownTo As DateTime?

    Private Sub TimerTick_Tick(sender As System.Object, e As System.EventArgs) Handles TimerTick.Tick
        UpdateTime()
    End Sub

    Private Sub UpdateTime()
        LabelTime.Text = Now.ToLongTimeString
        If _CountdownTo.HasValue Then
            ' A target that has already passed gives a negative span, so the display stops at
            ' 00:00:00 and does not count upward. Only the hours, minutes and seconds are shown,
            ' which is enough because SetCountdown keeps the target less than a day ahead.
            Dim toGo As TimeSpan = _CountdownTo.Value - Now
            If toGo < TimeSpan.Zero Then
                LabelDate.Text = String.Format("{0:00}:{1:00}:{2:00} - {3}", 0, 0, 0, _CountdownText)
            Else
                LabelDate.Text = String.Format("{0:00}:{1:00}:{2:00} - {3}", toGo.Hours, toGo.Minutes, toGo.Seconds, _CountdownText)
            End If
        Else
            ' Only the listed English cultures show the long date on its own; every other culture
            ' gets the weekday name in front, for example "Monday, " followed by its long date.
            Select Case Globalization.CultureInfo.CurrentCulture.Name
                Case "en-US", "en-CA", "en-NZ", "en-AU", "en-JM", "en-TT", "en-BZ"
                    LabelDate.Text = String.Format("{0:D}", Now.ToLongDateString)
                Case Else
                    LabelDate.Text = String.Format("{0}, {1:D}", Now.ToString("dddd"), Now.ToLongDateString)
            End Select
        End If
    End Sub

    Private Sub ClockDock_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        UpdateTime()
        If Globals.NxBasedCallProvider OrElse Globals.VxBasedCallProvider Then
            BackColor = VisualLine.XScreenColour
            LabelDate.BackColor = VisualLine.XScreenColour
            LabelTime.BackColor = VisualLine.XScreenColour
            LabelDate.ForeColor = Color.White
            LabelTime.ForeColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Searches downward from the label's height in pixels for the largest bold size at which the
    ''' current time text fits strictly inside the client area. Because of this, the font is
    ''' refitted whenever ClockDock_Resize changes the label's size.
    ''' </summary>
    Private Sub LabelTime_Resize(sender As System.Object, e As System.EventArgs) Handles LabelTime.Resize
        If LabelTime.Height <= 0 Then Return
        Dim sf As New StringFormat
        sf.Trimming = StringTrimming.None
        sf.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        Dim fontsize As Integer = LabelTime.Height
        Using gfx As Graphics = LabelTime.CreateGraphics
            For trySize As Integer = LabelTime.Height To 1 Step -1
                Using fnt As New Font(LabelDate.Font.FontFamily, trySize, FontStyle.Bold, GraphicsUnit.Pixel)
                    Dim liSize As SizeF = gfx.MeasureString(LabelTime.Text, fnt, New PointF(0, 0), sf)
                    If liSize.Width < LabelTime.ClientRectangle.Width Then
                        If liSize.Height < LabelTime.ClientRectangle.Height Then
                            ' FOUND IT - Break and draw the font!
                            fontsize = trySize
                            Exit For
                        End If
                    End If
                End Using
            Next
        End Using
        If fontsize < 1 Then
            fontsize = 1 ' Minimum font size
        End If
        LabelTime.Font = New Font(LabelTime.Font.FontFamily, fontsize, FontStyle.Bold, GraphicsUnit.Pixel)
    End Sub

    Private Sub ClockDock_Resize(sender As System.Object, e As System.EventArgs) Handles MyBase.Resize
        ' The date strip keeps a fixed height of 36 pixels at the bottom, and the time label takes
        ' the rest of the height.
        LabelTime.Size = New Size(Width, Height - 36)
        LabelDate.Size = New Size(Width, 36)
    End Sub

    Private Sub CountdownToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CountdownToolStripMenuItem.Click
        Using d As New DialogCountdown
            ' With no countdown set, the picker starts at the next quarter hour. For example,
            ' 14:20 gives 14:30 and 14:50 gives 15:00. At 23:50 it gives midnight, which
            ' SetCountdown then moves to tomorrow.
            If _CountdownTo.HasValue = False Then
                ' choose something nice
                Dim nowSpan As TimeSpan = Now.TimeOfDay
                If nowSpan.Minutes < 15 Then
                    d.DateTimePicker1.Value = Today.AddHours(nowSpan.Hours).AddMinutes(15)
                ElseIf nowSpan.Minutes < 30 Then
                    d.DateTimePicker1.Value = Today.AddHours(nowSpan.Hours).AddMinutes(30)
                ElseIf nowSpan.Minutes < 45 Then
                    d.DateTimePicker1.Value = Today.AddHours(nowSpan.Hours).AddMinutes(45)
                Else
                    d.DateTimePicker1.Value = Today.AddHours(nowSpan.Hours + 1)
                End If
            Else
                d.DateTimePicker1.Value = _CountdownTo.Value
                d.TextBoxMessage.Text = _CountdownText
            End If
            If d.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Only the picker's time of day is passed on, so any date chosen in the dialog is
                ' dropped.
                SetCountdown(d.DateTimePicker1.Value.TimeOfDay, d.TextBoxMessage.Text)
            End If
        End Using
    End Sub

    Private Sub ClearCountdownToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ClearCountdownToolStripMenuItem.Click
        _CountdownTo = Nothing
        UpdateTime()
    End Sub

    Public Sub ClearCountdown()
        _CountdownText = ""
        _CountdownTo = Nothing
        UpdateTime()
    End Sub

    Public Sub SetCountdown(ByVal newValue As TimeSpan, ByVal text As String)
        ' A time earlier than now means tomorrow. For example, at 14:00 a value of 10:30 targets
        ' 10:30 on the next day.
        If newValue.TotalHours < Now.TimeOfDay.TotalHours Then
            _CountdownTo = Today.Add(newValue).AddDays(1)
        Else
            _CountdownTo = Today.Add(newValue)
        End If
        _CountdownText = text
        ' Invoke lets callers on other threads use this method. From ShowChat, which already runs
        ' on the UI thread, the update happens directly.
        Invoke(New MethodInvoker(AddressOf UpdateTime))
    End Sub

    Public Sub _CallProvider_ChatReceived(ByVal sender As Object, ByVal e As ChatEventArgs) Handles _CallProvider.ChatReceived
        ' The provider may raise this event off the UI thread. BeginInvoke queues ShowChat there
        ' without blocking the provider.
        BeginInvoke(_ShowChat, e)
    End Sub

    Private Sub ShowChat(ByVal e As ChatEventArgs)
        Try
            ' "@xx" must be tested before the general "@" case, or it would be treated as a time
            ' to parse.
            If e.Text.StartsWith("@xx", StringComparison.OrdinalIgnoreCase) Then
                ClearCountdown()
            ElseIf e.Text.StartsWith("@", StringComparison.OrdinalIgnoreCase) Then
                Dim localSpan As TimeSpan = TimeSpanFromText(CountdownTimeFromText(e.Text))
                ' A zero span means the text did not parse, and a day or more (a bare "2" parses as two
                ' days) is no time of day, so the message is ignored.
                If localSpan.TotalMilliseconds > 0 AndAlso localSpan.TotalDays < 1 Then
                    SetCountdown(localSpan, CountdownTitleFromText(e.Text))
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a malformed message, is logged and swallowed so that chat
            ' handling keeps running.
            VelroTo.Common.Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    Public Function TimeSpanFromText(ByVal text As String) As TimeSpan
        ' Every "@" is removed, not just the leading one. If parsing fails, the default zero span
        ' is returned, which ShowChat treats as no time.
        text = text.Replace("@", "")
        Dim ts As TimeSpan
        Try
            ts = TimeSpan.Parse(text)
        Catch ex As Exception

        End Try
        Return ts
    End Function

    Public Function CountdownTimeFromText(ByVal text As String) As String
        Return text.Substring(0, EndOfTimeSpan(text) - 1).Trim
    End Function

    Public Function CountdownTitleFromText(ByVal text As String) As String
        Return text.Substring(EndOfTimeSpan(text) - 1)
    End Function

    Public Function EndOfTimeSpan(ByVal text As String) As Integer
        Dim index As Integer = 0
        Dim searching As Boolean = True
        While searching And index < text.Length
            If Char.IsLetter(text(index)) Then
                searching = False
            End If
            index += 1
        End While
        ' One past the first letter, or past the end when there is none, so the callers' "- 1"
        ' keeps the whole time.
        Return If(searching, index + 1, index)
    End Function


End Class
