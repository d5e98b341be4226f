' A chat window that sends what the user types through the assigned call provider and lists
' received messages newest first in a grid. Enter or the send button sends the text, and typing a
' lone "@" fills the box with the next interval time slot. The form stays disabled until a
' provider is set. Received chats come in on the provider's event and are posted to the UI thread
' with BeginInvoke before a row is added.
Imports VelroTo.Common
Imports VelroTo.Common.Settings


Public Class FormChat

    Public Sub New()

        Me.InitializeComponent()
        Me.DataGridViewChat.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font("Arial", 14, FontStyle.Regular)
        Me.DataGridViewChat.DefaultCellStyle.Font = New System.Drawing.Font("Arial", 14, FontStyle.Regular)

    End Sub

    Private Sub TextBoxChat_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBoxChat.KeyUp

        Dim ch As Char = Convert.ToChar(e.KeyCode)

        ' Select Case True takes the first case whose condition holds, so a box holding only "@"
        ' is expanded even when the key was Enter.
        Select Case True
            Case TextBoxChat.Text = "@"
                ' With the time 14:07 and an interval of 5, NextTimeSpan gives 14:10, so the box
                ' becomes "@" plus the short time string for 14:10, then ":00 ".
                TextBoxChat.Text = "@" + NextTimeSpan.ToShortTimeString + ":00 "
                TextBoxChat.Focus()
                TextBoxChat.SelectionStart = TextBoxChat.Text.Length
                'send key shift+end using SendKeys class
                System.Windows.Forms.SendKeys.Send("+{END}")
            Case e.KeyCode = Keys.Enter
                e.Handled = True
                SendChat()
        End Select
    End Sub

    ''' <summary>
    ''' Starts at the top of the current hour and steps forward by the configured interval until it
    ''' is no longer before now: at 14:07 with interval 5 it tries 14:00, 14:05 and returns 14:10,
    ''' while exactly 14:10:00 is returned as is.
    ''' </summary>
    Public Function NextTimeSpan() As DateTime
        Dim NowTime As DateTime = DateTime.Now
        Dim NextTime As DateTime = DateTime.Today.AddHours(DateTime.Now.Hour)
        Dim NextTimeSpanInterval As Integer = 5
        Try
            NextTimeSpanInterval = Convert.ToInt32(IniFile.GetIniSetting(Globals.SettingsInifile, "Chat", "ChatCountdownAutoInterval", "5"))
        Catch ex As Exception
            ' An unreadable setting is overwritten with "5", and the loop below uses the default
            ' of 5 minutes.
            IniFile.SaveIniSetting(Globals.SettingsInifile, "Chat", "ChatCountdownAutoInterval", "5")
        End Try
        While NextTime < NowTime
            NextTime = NextTime.AddMinutes(NextTimeSpanInterval)
        End While
        Return NextTime
    End Function

    ''' <summary>
    ''' Each message gets a fresh GUID and this machine's name as sender; the box is cleared only
    ''' when the send succeeds, so after a logged error the text stays for another try.
    ''' </summary>
    Private Sub SendChat()
        Try
            'Send chat
            CallProvider.Chat(Guid.NewGuid, My.Computer.Name, Globals.ChatName, TextBoxChat.Text)
            TextBoxChat.Text = ""
            TextBoxChat.Focus()
        Catch ex As Exception
            Log.General.WriteError("ButtonSendChat_Click - {0}", ex.ToString)
        End Try
    End Sub

    Private WithEvents _CallProvider As CallProvider
    Public Property CallProvider() As CallProvider
        Get
            Return _CallProvider
        End Get
        Set(ByVal value As CallProvider)
            _CallProvider = value
            ' A missing provider disables the whole form, so nothing can be sent without one.
            Me.Enabled = _CallProvider IsNot Nothing
        End Set
    End Property

    Private Delegate Sub ShowChatDelegate(ByVal e As ChatEventArgs)
    Private _ShowChat As New ShowChatDelegate(AddressOf ShowChat)

    Public Sub _CallProvider_ChatReceived(ByVal sender As Object, ByVal e As ChatEventArgs) Handles _CallProvider.ChatReceived
        ' BeginInvoke queues ShowChat on the UI thread and returns at once, so the provider's
        ' thread does not wait for the grid.
        Me.BeginInvoke(_ShowChat, e)
    End Sub

    Private Sub ShowChat(ByVal e As ChatEventArgs)

        Dim name As String
        Dim color As Drawing.Color

        ' A sender equal to this machine's name, which is what SendChat passes, marks the message
        ' as our own, so it is shown as "Me" in gray.
        If e.Sender = My.Computer.Name Then
            name = "Me"
            color = Drawing.Color.Gray
        Else
            name = e.Name
            color = Drawing.Color.Black
        End If

        ' Inserting at index 0 keeps the newest message at the top.
        DataGridViewChat.Rows.Insert(0, New DataGridViewRowChat(Now, name, e.Text, color))
        ' Mono sizes a new row for the default font, not the grid's larger one, and draws no text
        ' that does not fit.
        DataGridViewChat.Rows(0).MinimumHeight = DataGridViewChat.DefaultCellStyle.Font.Height

    End Sub

    Private Sub ButtonSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSend.Click
        SendChat()
    End Sub

End Class
