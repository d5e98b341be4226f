' Finds devices on an IPv4 network, reads their details over Telnet and sends them configuration,
' all from one dialog. The scan handler pings each host in a last-octet range and, for each host
' that answers, logs in through ConnectPatton and reads product name and software version. The
' status handler logs into one host and tabulates its FXO port states, and the load handler logs
' into that same host and replays a configuration file line by line. ConnectPatton is the shared
' login step: it returns a connected client whose session log was cleared at the prompt, or it
' records the failure as a red row in the scan list and returns Nothing. Each handler disables the
' form while it works and re-enables it in a Finally block.
Imports System.Net
Imports System.Net.NetworkInformation
Imports VelroTo.Common
Imports VelroTo.Net
Imports System.Net.Sockets

Public Class DialogPattonConfig


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Sets DialogResult before closing so a caller using ShowDialog sees which button ended
        ' the dialog.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogPattonConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first three octets of the local address are copied, so both the scan range and
        ' the single-host fields start on the local network's prefix; the scan's last-octet bounds
        ' are left to the user and the single host defaults to .1.
        Dim ip As Byte() = Globals.LocalIp.GetAddressBytes

        MaskedTextBox1.Text = ip(0)
        MaskedTextBox2.Text = ip(1)
        MaskedTextBox3.Text = ip(2)

        MaskedTextBoxStatus1.Text = ip(0)
        MaskedTextBoxStatus2.Text = ip(1)
        MaskedTextBoxStatus3.Text = ip(2)
        MaskedTextBoxStatus4.Text = "1"

    End Sub

    Private Sub ButtonScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonScan.Click
        ' Results from any earlier scan are dropped before validation, so a rejected range also
        ' leaves the list empty.
        ListViewScan.Items.Clear()

        Try
            Dim a, b, c, dfrom, dto As Byte

            ' Each field must parse as a Byte (0 to 255); the first failure shows a message and
            ' exits, and the outer Finally still clears the label and re-enables the form.
            If Not Byte.TryParse(MaskedTextBox1.Text, a) Then
                BBMessageBox.Show(My.Resources.PattonSearchRangeInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not Byte.TryParse(MaskedTextBox2.Text, b) Then
                BBMessageBox.Show(My.Resources.PattonSearchRangeInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not Byte.TryParse(MaskedTextBox3.Text, c) Then
                BBMessageBox.Show(My.Resources.PattonSearchRangeInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not Byte.TryParse(MaskedTextBox4.Text, dfrom) Then
                BBMessageBox.Show(My.Resources.PattonSearchRangeInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not Byte.TryParse(MaskedTextBox5.Text, dto) Then
                BBMessageBox.Show(My.Resources.PattonSearchRangeInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Equal bounds scan one host: from 10 to 5 is rejected, while 10 to 10 pings only the
            ' .10 address.
            If dto < dfrom Then
                BBMessageBox.Show(My.Resources.PattonSearchRangeToInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' DoEvents below pumps window messages during the loop, so the form is disabled to
            ' stop a second click from starting a nested scan.
            Me.Enabled = False
            ' The counter is an Integer because a Byte counter would overflow when stepping past
            ' 255 after the last host, for example in the range 250 to 255.
            For d As Integer = dfrom To dto
                Dim ipaddress(3) As Byte
                ipaddress(0) = a
                ipaddress(1) = b
                ipaddress(2) = c
                ipaddress(3) = CByte(d)

                Dim ip As New System.Net.IPAddress(ipaddress)

                LabelProgress.Text = String.Format(My.Resources.PattonPinging, ip)
                ' All work runs on the UI thread, so DoEvents is what lets the label repaint
                ' before the blocking ping.
                Application.DoEvents()

                Dim r As PingReply
                Using p As New Ping
                    ' With a 100 ms timeout, any host that answers slower than that is reported as
                    ' timed out.
                    r = p.Send(ip, 100)
                End Using

                Select Case r.Status
                    Case IPStatus.Success
                        ' The prompt is the address followed by ">", which the Telnet waits below
                        ' match to know a command has finished.
                        Dim prompt = ip.ToString & ">"

                        Try
                            LabelProgress.Text = String.Format(My.Resources.PattonConnecting, ip)
                            Application.DoEvents()

                            Dim telnetClient As TelnetClient = ConnectPatton(ip)

                            If telnetClient IsNot Nothing Then
                                Try
                                    ' Waits for the prompt before sending, then waits for the
                                    ' prompt again so the whole command output is in SessionLog
                                    ' before it is parsed.
                                    telnetClient.WaitAndSend(prompt, "show version")
                                    telnetClient.WaitFor(prompt)

                                    Dim lvi As ListViewItem = ListViewScan.Items.Add(ip.ToString)
                                    ' ConnectPatton cleared the log at login, so the tooltip holds
                                    ' only the show version exchange.
                                    lvi.ToolTipText = telnetClient.SessionLog

                                    Dim productname As String = telnetClient.FindStringBetween("Productname      : ", vbCrLf, "")


                                    ' Two label spellings are tried; the second is used only when
                                    ' the first yields null or empty.
                                    If String.IsNullOrEmpty(productname) Then
                                        productname = telnetClient.FindStringBetween("Product name     : ", vbCrLf, "")
                                    End If

                                    lvi.SubItems.Add(productname)
                                    lvi.SubItems.Add(telnetClient.FindStringBetween("Software Version : ", vbCrLf, ""))
                                Finally
                                    ' The Finally disconnects even when parsing throws.
                                    telnetClient.Disconnect()
                                End Try
                            End If
                        Catch ex As ApplicationException
                            ' ApplicationException and SocketException are handled per host so the
                            ' loop moves on to the next address; other exceptions, including the
                            ' NotImplementedException that ConnectPatton can throw, reach the
                            ' outer Catch and end the whole scan.
                            LabelProgress.Text = String.Format("{0} - {1}", ip, ex.Message)
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(100)
                        Catch ex As SocketException
                            Log.General.WriteVerbose(ex.Message)
                            LabelProgress.Text = String.Format("{0} - {1}", ip, ex.Message)
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(100)
                        End Try
                    Case IPStatus.TimedOut
                        LabelProgress.Text = String.Format(My.Resources.PattonTimedOut, ip)
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(100)
                    ' Other ping statuses show the enum name and pause a full second instead of
                    ' 100 ms.
                    Case Else
                        LabelProgress.Text = String.Format("{0} - {1}", ip, r.Status)
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(1000)
                End Select
            Next
        Catch ex As Exception
            ' Logs the full exception text and shows only its message; the Finally then clears the
            ' label and re-enables the form.
            Log.General.WriteError(ex.ToString)
            BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            LabelProgress.Text = ""
            Me.Enabled = True
        End Try
    End Sub

    Private Function ConnectPatton(ByVal ip As System.Net.IPAddress) As TelnetClient
        ' Port 23 is the standard Telnet port.
        Dim telnetClient As New TelnetClient(ip, 23, 3)

        Dim prompt = ip.ToString & ">"

        LabelProgress.Text = String.Format(My.Resources.PattonConnecting, ip)
        Application.DoEvents()

        telnetClient.Connect()
        ' The case numbers follow the order of the strings passed to WaitFor: 0 when the lockout
        ' text appears first and 1 at the login prompt; any other result is thrown as
        ' NotImplementedException.
        Try
            'wordt aangeboden
            Select Case telnetClient.WaitFor("Lockout for ", "login: ")
                Case 0
                    ' The failure row goes into the scan list no matter which handler called, so a
                    ' failed login from the status or load buttons also shows there.
                    Dim lvi As ListViewItem = ListViewScan.Items.Add(ip.ToString)
                    lvi.ToolTipText = telnetClient.SessionLog
                    lvi.SubItems.Add(My.Resources.PattonLockedOut)
                    lvi.BackColor = Drawing.Color.Red
                    lvi.ForeColor = Drawing.Color.White
                    telnetClient.Disconnect()
                    ' Nothing tells the caller that login did not succeed; the client is already
                    ' disconnected.
                    Return Nothing
                Case 1
                    ' The username is sent right after the login prompt matched, and the password
                    ' only after the password prompt appears.
                    telnetClient.SendMessage(TextBoxUsername.Text)
                    telnetClient.WaitAndSend("password: ", TextBoxPassword.Text)
                    ' After the password the device prints either the failure text (0) or the
                    ' address prompt (1).
                    Select Case telnetClient.WaitFor("Authentication failed!", prompt)
                        Case 0
                            Dim lvi As ListViewItem = ListViewScan.Items.Add(ip.ToString)
                            lvi.ToolTipText = telnetClient.SessionLog
                            lvi.SubItems.Add(My.Resources.PattonInvalidUserPassword)
                            lvi.BackColor = Drawing.Color.Red
                            lvi.ForeColor = Drawing.Color.White
                            telnetClient.Disconnect()
                            Return Nothing
                        Case 1
                            'in the CLI
                            telnetClient.ClearSessionLog()
                            ' The caller now owns the connected client and must disconnect it.
                            Return telnetClient
                        Case Else
                            Throw New NotImplementedException

                    End Select
                Case Else
                    Throw New NotImplementedException
            End Select
        Catch
            ' Any exception during login disconnects the client and is rethrown unchanged to the
            ' caller.
            telnetClient.Disconnect()
            Throw
        End Try
    End Function

    Private Sub ButtonStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStatus.Click
        ListViewStatus.Items.Clear()
        Try
            Dim a, b, c, d As Byte

            If Not Byte.TryParse(MaskedTextBoxStatus1.Text, a) Then
                BBMessageBox.Show(My.Resources.PattonIPInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If Not Byte.TryParse(MaskedTextBoxStatus2.Text, b) Then
                BBMessageBox.Show(My.Resources.PattonIPInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            If Not Byte.TryParse(MaskedTextBoxStatus3.Text, c) Then
                BBMessageBox.Show(My.Resources.PattonIPInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            If Not Byte.TryParse(MaskedTextBoxStatus4.Text, d) Then
                BBMessageBox.Show(My.Resources.PattonIPInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Disabled only after validation; the early Exit Sub calls above still pass through
            ' the outer Finally, which sets Enabled back to True.
            Me.Enabled = False

            Dim ipaddress(3) As Byte
            ipaddress(0) = a
            ipaddress(1) = b
            ipaddress(2) = c
            ipaddress(3) = d

            Dim ip As New System.Net.IPAddress(ipaddress)

            Dim prompt As String = ip.ToString & ">"

            Try
                Dim telnetClient As TelnetClient = ConnectPatton(ip)
                ' Exit Sub here still runs the outer Finally, so the form is re-enabled after a
                ' failed login.
                If telnetClient Is Nothing Then Exit Sub
                Try

                    telnetClient.WaitAndSend(prompt, "show port fxo")
                    telnetClient.WaitFor(prompt)


                    ' Splitting on CR and LF as separate characters leaves an empty entry between
                    ' each pair, so consecutive device lines sit two indices apart; offset i+2k is
                    ' therefore the k-th line after the "Line State" line.
                    Dim lines() As String = telnetClient.SessionLog.Split(vbCrLf.ToCharArray)

                    For i As Integer = 0 To lines.Length - 1

                        If lines(i).StartsWith("    Line State:                         ") Then
                            ' Rows are numbered by position, for example the third matched port
                            ' gets 3.
                            Dim l As ListViewItem = ListViewStatus.Items.Add(ListViewStatus.Items.Count + 1)
                            ' The value is whatever follows a fixed-width label, so the match
                            ' depends on the exact spacing the device prints.
                            l.SubItems.Add(lines(i).Substring("    Line State:                         ".Length))
                            ' Index i+4 is the second line after "Line State", read past its own
                            ' fixed-width "State:" label.
                            l.SubItems.Add(lines(i + 4).Substring("    State:                              ".Length))
                            ' The tooltip joins the 1st and then the 3rd through 8th lines after
                            ' "Line State", using the same two-index step.
                            l.ToolTipText = lines(i + 2) & vbCrLf & _
                                            lines(i + 6) & vbCrLf & _
                                            lines(i + 8) & vbCrLf & _
                                            lines(i + 10) & vbCrLf & _
                                            lines(i + 12) & vbCrLf & _
                                            lines(i + 14) & vbCrLf & _
                                            lines(i + 16) & vbCrLf

                        End If
                    Next
                Finally
                    telnetClient.Disconnect()
                End Try
            Catch ex As Exception
                ' The error is logged and shown here, and the outer Finally re-enables the form.
                Log.General.WriteError(ex.ToString)
                BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub ButtonLoadConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLoadConfig.Click
        Try

            Dim a, b, c, d As Byte

            ' Uses the same address fields as the status button, so both act on one host.
            If Not Byte.TryParse(MaskedTextBoxStatus1.Text, a) Then
                BBMessageBox.Show(My.Resources.PattonIPInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If Not Byte.TryParse(MaskedTextBoxStatus2.Text, b) Then
                BBMessageBox.Show(My.Resources.PattonIPInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            If Not Byte.TryParse(MaskedTextBoxStatus3.Text, c) Then
                BBMessageBox.Show(My.Resources.PattonIPInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            If Not Byte.TryParse(MaskedTextBoxStatus4.Text, d) Then
                BBMessageBox.Show(My.Resources.PattonIPInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim Filename As String
            ' The file is chosen before any connection, so cancelling exits without contacting the
            ' device.
            Using ofn As New OpenFileDialog
                ofn.Filter = "Patton configuration files|*.cfg"
                Select Case ofn.ShowDialog
                    Case DialogResult.OK
                        Filename = ofn.FileName
                    Case Else
                        Exit Sub
                End Select
            End Using


            Me.Enabled = False


            Dim ipaddress(3) As Byte
            ipaddress(0) = a
            ipaddress(1) = b
            ipaddress(2) = c
            ipaddress(3) = d

            Dim ip As New System.Net.IPAddress(ipaddress)

            Dim prompt As String = ip.ToString & ">"
            ' After "enable" the prompt ends in "#"; promptAny matches any "#", so each
            ' configuration line waits only for a "#" rather than a full address prompt.
            Dim promptCFG As String = ip.ToString & "#"
            Dim promptAny As String = "#"

            Try
                Dim telnetClient As TelnetClient = ConnectPatton(ip)
                If telnetClient Is Nothing Then Exit Sub
                Try

                    telnetClient.WaitAndSend(prompt, "enable")
                    telnetClient.WaitAndSend(promptCFG, "configure")

                    ' The split leaves empty entries between CR and LF, which the next check
                    ' skips; lines starting with "#" are treated as comments, but one with leading
                    ' spaces before "#" is still sent.
                    For Each line As String In My.Computer.FileSystem.ReadAllText(Filename).Split(vbCrLf.ToCharArray)

                        If String.IsNullOrEmpty(line) Then Continue For
                        If line.StartsWith("#") Then Continue For

                        ' Each line waits for a "#" before the next is sent, keeping the device's
                        ' output in step with the file.
                        telnetClient.SendAndWait(line, promptAny)
                    Next

                    ' The copy to startup-config and the reload run only on Yes, and the device's
                    ' restart question is answered with yes.
                    If BBMessageBox.Show(My.Resources.PattonSaveChanges, System.Windows.Forms.Application.ProductName, MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        telnetClient.Timeout = 10
                        telnetClient.WaitAndSend(promptAny, "copy running-config startup-config")
                        telnetClient.WaitAndSend(promptAny, "reload")
                        telnetClient.WaitAndSend("Press 'yes' to restart, 'no' to cancel", "yes")
                    End If

                    ' Shows the whole session log, including the device's replies to every line
                    ' sent.
                    BBMessageBox.Show(telnetClient.SessionLog, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)


                Finally
                    telnetClient.Disconnect()
                End Try
            Catch ex As Exception
                Log.General.WriteError(ex.ToString)
                BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Finally
            Me.Enabled = True
        End Try
    End Sub
End Class
