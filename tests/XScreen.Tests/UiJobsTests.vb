Imports System.Windows.Forms
Imports PhoneBOX.Audio
Imports WeifenLuo.WinFormsUI.Docking
Imports XScreen.Core

''' <summary>
''' The remaining user jobs of 010 under Xvfb: clock and countdown, image and web docks, the docks'
''' texts, About, the close dialog, saved layouts, docking lock, and the settings dialog writing the ini.
''' </summary>
<Collection("XScreen.Core Globals")>
Public Class UiJobsTests



    ''' <summary>Answers each modal dialog the program opens on this thread, once, with the given action.</summary>
    Private NotInheritable Class OnDialog
        Implements IDisposable
        Public ReadOnly Seen As New List(Of String)
        Private ReadOnly _timer As New Timer With {.Interval = 50}
        Private ReadOnly _done As New HashSet(Of Form)
        Public Sub New(answer As Action(Of Form))
            AddHandler _timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible AndAlso _done.Add(x)).ToList()
                        Seen.Add(f.GetType().Name)
                        answer(f)
                    Next
                End Sub
            _timer.Start()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Dispose()
        End Sub
    End Class

    Private Shared Function Find(Of T As Control)(owner As Control, name As String) As T
        Return CType(owner.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>A Friend member of 010 (a designer WithEvents field), read by reflection.</summary>
    Private Shared Function Member(Of T)(owner As Object, name As String) As T
        Return CType(owner.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(owner), T)
    End Function

    Private Shared Sub SetIni(section As String, key As String, value As String)
        VelroTo.Common.Settings.IniFile.SaveIniSetting(TestApplicationType.IniFile, section, key, value)
    End Sub

    ''' <summary>Runs the test on the UI thread and puts the test ini back as it was.</summary>
    Private Shared Sub OnUi(test As Action)
        TestSupport.Start()
        Dim ini As String = File.ReadAllText(TestApplicationType.IniFile)
        Try
            TestSupport.OnUiThread(test)
        Finally
            File.WriteAllText(TestApplicationType.IniFile, ini)
        End Try
    End Sub

    <Fact>
    Public Sub Clock_CountdownFromDialogAndChat()
        OnUi(
            Sub()
                Dim provider As New TestProvider()
                Using clock As New ClockDock With {.CallProvider = provider}, answer As New OnDialog(
                        Sub(f)
                            Dim d As DialogCountdown = CType(f, DialogCountdown)
                            d.Controls.Find("TextBoxMessage", True).Single().Text = "News"
                            CType(d.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                        End Sub)
                    clock.Show()
                    clock.ContextMenuStrip.Items("CountdownToolStripMenuItem").PerformClick()
                    Dim label As Label = Find(Of Label)(clock, "LabelDate")
                    Assert.Equal({"DialogCountdown"}, answer.Seen)
                    Assert.Matches("^\d\d:\d\d:\d\d - News$", label.Text)
                    Dim toGo As TimeSpan = TimeSpan.Parse(label.Text.Substring(0, 8))
                    Assert.InRange(toGo.TotalMinutes, 0, 15)   ' the next quarter hour

                    ' A buddy's chat "@xx" clears it; "@hh:mm:ss title" sets it.
                    provider.OnChatReceived(New ChatEventArgs(Guid.NewGuid(), "buddy", "Buddy", "@xx"))
                    TestSupport.Pump()
                    Assert.DoesNotContain("News", label.Text)
                    provider.OnChatReceived(New ChatEventArgs(Guid.NewGuid(), "buddy", "Buddy", "@" & Now.AddHours(2).ToString("HH:mm:ss") & " Travel"))
                    TestSupport.Pump()
                    Assert.Matches("^0[12]:\d\d:\d\d - Travel$", label.Text)
                    ' A time with no title is read whole; a bare number (days) is no time of day.
                    provider.OnChatReceived(New ChatEventArgs(Guid.NewGuid(), "buddy", "Buddy", "@" & Now.AddHours(2).ToString("HH:mm:ss")))
                    TestSupport.Pump()
                    Assert.Matches("^0[12]:\d\d:\d\d - $", label.Text)
                    provider.OnChatReceived(New ChatEventArgs(Guid.NewGuid(), "buddy", "Buddy", "@2 Sport"))
                    TestSupport.Pump()
                    Assert.DoesNotContain("Sport", label.Text)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub ImageDock_ShowsTheIniImage()
        OnUi(
            Sub()
                Dim file As String = Path.Combine(TestApplicationType.Folder, "studio.png")
                Using picture As New Drawing.Bitmap(40, 30)
                    picture.Save(file, Drawing.Imaging.ImageFormat.Png)
                End Using
                SetIni("imageviewer", "imagefile", file)
                SetIni("imageviewer", "displaytype", "5")
                Using dock As New ImageDock()
                    dock.Show()
                    Dim box As PictureBox = Find(Of PictureBox)(dock, "PictureBoxImageViewer")
                    Assert.Equal(New Drawing.Size(40, 30), box.Image.Size)
                    Assert.Equal(PictureBoxSizeMode.Zoom, box.SizeMode)
                    box.Image.Dispose()
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' Mono's WebBrowser has no engine (no gluezilla), so it fetches nothing; what runs is the dock's own part:
    ''' the ini's page and whether the address bar shows it.
    ''' </summary>
    <Fact>
    Public Sub WebDock_IniPageAndAddressBar()
        OnUi(
            Sub()
                SetIni("webviewer", "defaulturl", "http://127.0.0.1:8019/studio.html")
                For Each bar As Boolean In {True, False}
                    SetIni("webviewer", "showaddressbar", bar.ToString())
                    Using dock As New WebDock()
                        dock.Show()
                        Dim address As TextBox = Find(Of TextBox)(dock, "TextBoxUrl")
                        Assert.Equal(bar, address.Visible)
                        Assert.Equal(If(bar, "http://127.0.0.1:8019/studio.html", ""), address.Text)
                        Assert.Equal(If(bar, 2, 1), Find(Of TableLayoutPanel)(dock, "TableLayoutPanelWeb").RowCount)
                    End Using
                Next
            End Sub)
    End Sub

    ''' <summary>Runs the test with a shown TestForm (no provider) on the UI thread; the ini is put back after.</summary>
    Private Shared Sub WithForm(test As Action(Of TestForm))
        OnUi(
            Sub()
                Using form As New TestForm(Nothing)
                    form.Show()
                    test(form)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub About_ShowsProductAndVersion()
        WithForm(
            Sub(form)
                Dim title As String = Nothing, version As String = Nothing
                Using answer As New OnDialog(Sub(f)
                                                 title = f.Text
                                                 version = f.Controls.Find("Version", True).Single().Text
                                                 f.Close()
                                             End Sub)
                    Member(Of ToolStripMenuItem)(form, "AboutToolStripMenuItem").PerformClick()
                    Assert.Equal({"AboutBox"}, answer.Seen)
                End Using
                Assert.StartsWith("About ", title)
                Assert.Equal("Version " & GetType(FormMain).Assembly.GetName().Version.ToString(), version)
            End Sub)
    End Sub

    ''' <summary>
    ''' Mono draws no text that does not fit its control: in the default layout the docks' columns have
    ''' their headers, the call details' buttons room for their texts, and a chat row for its font.
    ''' </summary>
    <Fact>
    Public Sub Docks_TextsHaveRoomUnderMono()
        WithForm(
            Sub(form)
                form.ClientSize = New Drawing.Size(1024, 700)
                form.Run("InitialConfig")
                form.Run("LoadDockForms", "(Default)", 6)
                Dim headers = Function(list As String) Find(Of ListView)(form, list).Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text)
                Assert.Equal({"", "", "Time", "Name", "Location", "Number", "Rating"}, headers("ListViewCallLog"))
                Assert.Equal({"", "Name", "Location", "Number", "Rating"}, headers("ListViewDirectory"))
                For Each name As String In {"ButtonDial", "ButtonCopyToDirectory", "ButtonHistory"}
                    Dim button As Button = Find(Of Button)(form, name)
                    Assert.True(button.Height >= button.PreferredSize.Height, name)
                Next
                Dim toDirectory As Button = Find(Of Button)(form, "ButtonCopyToDirectory")
                Assert.True(toDirectory.Width >= toDirectory.PreferredSize.Width)

                Dim provider As New TestProvider()
                Using chat As New FormChat With {.CallProvider = provider}
                    chat.Show()
                    provider.OnChatReceived(New ChatEventArgs(Guid.NewGuid(), "buddy", "Buddy", "Traffic at 18:45"))
                    TestSupport.Pump()
                    Dim grid As DataGridView = Find(Of DataGridView)(chat, "DataGridViewChat")
                    Assert.Equal("Traffic at 18:45", grid.Rows(0).Cells(2).Value)
                    Assert.True(grid.Rows(0).Height >= grid.DefaultCellStyle.Font.Height)
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' Closing asks Quit or Reconnect: Quit lets the window close, Reconnect keeps it and restarts the program.
    ''' With no buddies to warn about, the dialog drops its info text and both buttons stay inside it.
    ''' </summary>
    <Fact>
    Public Sub Close_QuitOrReconnect()
        Globals.IsBuddy = True   ' a buddy: no buddies of its own to warn about
        Try
            For Each choice As String In {"ButtonQuit", "ButtonReconnect"}
                WithForm(
                    Sub(form)
                        Dim inside As Boolean
                        Using answer As New OnDialog(Sub(f)
                                                         inside = f.Controls.OfType(Of Button)().All(Function(b) b.Top >= 0 AndAlso b.Bottom <= f.ClientSize.Height)
                                                         CType(f.Controls.Find(choice, True).Single(), Button).PerformClick()
                                                     End Sub)
                            form.Item("ToolStripButtonClose").PerformClick()
                            Assert.Equal({"DialogClose"}, answer.Seen)
                        End Using
                        Assert.True(inside)
                        If choice = "ButtonQuit" Then
                            Assert.True(form.IsDisposed OrElse Not form.Visible)
                            Assert.False(Globals.SignalRestart)
                        Else
                            Assert.True(form.Visible)
                            TestSupport.Pump()
                            Assert.True(Globals.SignalRestart)
                        End If
                    End Sub)
                Globals.SignalRestart = False
            Next
        Finally
            Globals.IsBuddy = False
            Globals.SignalRestart = False
        End Try
    End Sub

    ''' <summary>With no [regional] CountryCode the start's settings check shows the first-time location dialog, then stops the start for the restart.</summary>
    <Fact>
    Public Sub FirstTimeLocation_StopsTheStartForARestart()
        Try
            WithForm(
                Sub(form)
                    Using answer As New OnDialog(Sub(f) f.Close())
                        Assert.False(CBool(GetType(FormMain).GetMethod("CheckServerSettings", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, Nothing)))
                        Assert.Equal({"DialogFirstTimeLocationSettings"}, answer.Seen)
                    End Using
                    Assert.True(Globals.SignalRestart)
                End Sub)
        Finally
            Globals.SignalRestart = False
        End Try
    End Sub

    ''' <summary>Save layout writes the docks to a named file and makes it the default; Load layout lists it and lays it out again.</summary>
    <Fact>
    Public Sub Layout_SaveThenLoadFromTheMenu()
        Directory.CreateDirectory(VelroTo.Common.Log.CommonApplicationData)   ' made by Log.CreateInstance at start-up
        Dim file As String = Path.Combine(VelroTo.Common.Log.CommonApplicationData, "UiJobs Studio.soloLayout")
        IO.File.Delete(file)
        Try
            WithForm(
                Sub(form)
                    form.Run("InitialConfig")
                    form.Run("LoadDockForms", "(Default)", 6)
                    Using answer As New OnDialog(Sub(f)
                                                     f.Controls.Find("TextBoxLayoutname", True).Single().Text = "UiJobs Studio"
                                                     CType(f.Controls.Find("CheckBoxDefaultLayout", True).Single(), CheckBox).Checked = True
                                                     CType(f.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                                                 End Sub)
                        Member(Of ToolStripMenuItem)(form, "SaveLayoutToolStripMenuItem").PerformClick()
                        Assert.Equal({"DialogSaveLayout"}, answer.Seen)
                    End Using
                    Assert.True(IO.File.Exists(file))
                    Assert.Equal(file, VelroTo.Common.Settings.IniFile.GetIniSetting(TestApplicationType.IniFile, "layout", "defaultLayout", ""))

                    form.Clock.Hide()
                    Dim tools As ToolStripDropDownButton = CType(form.Item("ToolStripDropDownButtonTools"), ToolStripDropDownButton)
                    tools.ShowDropDown()
                    tools.HideDropDown()
                    Dim load As ToolStripMenuItem = Member(Of ToolStripMenuItem)(form, "LoadLayoutToolStripMenuItem")
                    Assert.Contains("(Default)", load.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text))
                    load.DropDownItems.Cast(Of ToolStripItem).Single(Function(i) i.Text = "UiJobs Studio").PerformClick()
                    Assert.Same(form.Panel, form.Clock.DockPanel)
                    Assert.False(form.Clock.IsHidden)
                End Sub)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>Tools > Send logs mails the newest log and every ini of the log folder, zipped, through the [smtp] server.</summary>
    <Fact>
    Public Sub SendLogs_MailsTheZippedLogs()
        Dim mail As String = Path.Combine(TestApplicationType.Folder, "logmail")
        If Directory.Exists(mail) Then Directory.Delete(mail, True)
        Dim smtp As New SmtpStandIn.SmtpServer(TestSupport.Address, 25, mail)
        smtp.Start()
        VelroTo.Common.Log.CreateInstance()
        Dim older As String = Path.Combine(VelroTo.Common.Log.Instance.LogFileFolder, "UiJobs older.log")
        Try
            IO.File.WriteAllText(older, "yesterday")
            IO.File.SetLastWriteTime(older, Now.AddDays(-1))
            Dim expected = Directory.GetFiles(VelroTo.Common.Log.Instance.LogFileFolder, "*.ini").Select(Function(f) Path.GetFileName(f)).Concat({Application.ProductName & ".log"}).OrderBy(Function(n) n)
            WithForm(
                Sub(form)
                    Using answer As New OnDialog(Sub(f)
                                                     f.Controls.Find("TextBoxFrom", True).Single().Text = "studio@example.org"
                                                     f.Controls.Find("TextBoxTo", True).Single().Text = "support@example.org"
                                                     CType(f.AcceptButton, Button).PerformClick()
                                                 End Sub)
                        Member(Of ToolStripMenuItem)(form, "ToolStripMenuItemSendLogs").PerformClick()
                        Assert.Equal({"DialogEmailLog"}, answer.Seen)
                    End Using
                End Sub)
            Dim message As String = IO.File.ReadAllText(Directory.GetFiles(mail, "*.eml").Single())
            Assert.Contains("X-Envelope-To: support@example.org", message)
            Dim attachment As String = Text.RegularExpressions.Regex.Match(message, "application/zip(?:.+\r\n)+\r\n([A-Za-z0-9+/=\r\n]+)").Groups(1).Value
            Using zip As New IO.Compression.ZipArchive(New MemoryStream(Convert.FromBase64String(attachment)))
                Assert.Equal(expected, zip.Entries.Select(Function(e) e.Name).OrderBy(Function(n) n))
            End Using
        Finally
            VelroTo.Common.Log.CloseInstance()
            IO.File.Delete(older)
            smtp.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Tools > Unlock docking lets the user move the docks and the next click locks them again; on Mono
    ''' DockPanelSuite refuses end-user docking, so there the docks stay locked.
    ''' </summary>
    <Fact>
    Public Sub Docking_UnlockAndLock()
        WithForm(
            Sub(form)
                form.Run("InitialConfig")
                form.Run("LoadDockForms", "(Default)", 6)
                Assert.False(form.Panel.AllowEndUserDocking)
                Dim menu As ToolStripMenuItem = Member(Of ToolStripMenuItem)(form, "ToolStripMenuItemUnlockDocking")
                If Type.GetType("Mono.Runtime") IsNot Nothing Then
                    Assert.Throws(Of InvalidOperationException)(Sub() menu.PerformClick())
                    Assert.False(form.Panel.AllowEndUserDocking)
                    Return
                End If
                menu.PerformClick()
                Assert.True(form.Panel.AllowEndUserDocking)
                menu.PerformClick()
                Assert.False(form.Panel.AllowEndUserDocking)
            End Sub)
    End Sub

    ''' <summary>The settings dialog: values changed on several pages are in the ini after OK, the XScreen page's numbers, an Element channel 2 above 100 and the call group as the program had them.</summary>
    <Fact>
    Public Sub Settings_PagesSaveToTheIni()
        OnUi(
            Sub()
                SetIni("xscreen", "dialprefixcharlength", "4")
                SetIni("xscreen", "postlinebuttonpause", "300")
                SetIni("element", "channel2", "101")
                Using dialog As New DialogSettings(), answer As New OnDialog(
                        Sub(f)
                            If Not TypeOf f Is DialogSettings Then f.Close() : Return
                            Dim pages As Dictionary(Of SettingsPageType, UserControl) = CType(f, DialogSettings).SettingsControls
                            For Each change In {Tuple.Create("radioBtnData", SettingsPageType.Data, "TextBoxSmtpServer", "mail.studio.example.org"),
                                                Tuple.Create("radioBtnChat", SettingsPageType.Chat, "textChatCountdownInterval", "7"),
                                                Tuple.Create("radioBtnWeb", SettingsPageType.Web, "TextBoxDefaultUrl", "http://127.0.0.1:8019/news.html"),
                                                Tuple.Create("radioBtnImage", SettingsPageType.Image, "TextBoxImageLocation", "/tmp/studio.png")}
                                CType(f.Controls.Find(change.Item1, True).Single(), RadioButton).PerformClick()
                                Assert.True(pages(change.Item2).Visible, change.Item1)
                                pages(change.Item2).Controls.Find(change.Item3, True).Single().Text = change.Item4
                            Next
                            CType(pages(SettingsPageType.Image).Controls.Find("RadioButtonStretchImage", True).Single(), RadioButton).Checked = True
                            CType(f.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                        End Sub)
                    CType(dialog.SettingsControls(SettingsPageType.XScreenSettings), SettingsXScreen).Initialise()   ' as FormMainXScreen does
                    Assert.Equal(DialogResult.OK, dialog.ShowDialog())
                    Assert.Equal({"DialogSettings"}, answer.Seen)
                End Using
                For Each saved In {({"smtp", "server", "mail.studio.example.org"}), ({"Chat", "ChatCountdownAutoInterval", "7"}),
                                   ({"webviewer", "defaulturl", "http://127.0.0.1:8019/news.html"}), ({"imageviewer", "imagefile", "/tmp/studio.png"}),
                                   ({"imageviewer", "displaytype", "2"}), ({"xscreen", "dialprefixcharlength", "4"}), ({"xscreen", "postlinebuttonpause", "300"}), ({"element", "channel2", "101"}),
                                   ({"data", "SoloGroup", Data.CoreDataProvider.DataGroup})}   ' the group the program works in, with none set
                    Assert.Equal(saved(2), VelroTo.Common.Settings.IniFile.GetIniSetting(TestApplicationType.IniFile, saved(0), saved(1), ""))
                Next
            End Sub)
    End Sub

    ''' <summary>A withheld-number entry is taken out of the caller's number; the empty entry a trailing "|" leaves is ignored.</summary>
    <Fact>
    Public Sub CallerId_WithheldExceptionsWithATrailingPipe()
        OnUi(
            Sub()
                SetIni("regional", "CLIWithheldExceptions", "0800|")
                Dim session As New TestSession()
                session.SetCLI("sip:08001234567@host")
                Assert.Equal("1234567", session.GetCLI())
            End Sub)
    End Sub

End Class
