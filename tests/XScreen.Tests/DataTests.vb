Imports System.Reflection
Imports System.Windows.Forms
Imports XScreen.Core

''' <summary>
''' The data jobs through the program's own classes (Data.*, the forms that show the data, 007's
''' GenDbProvider and SqlTableSync) against the SQL Server stand-in.
''' </summary>
<Collection("XScreen.Core Globals")>
Public Class DataTests

    Private Shared ReadOnly Random As New Random()

    Private Shared Function NewNumber() As String
        Return "07" & Random.Next(100000000, 999999999).ToString()
    End Function

    ''' <summary>A completed call, as the call log lists it.</summary>
    Private Shared Function AddCall(number As String, start As Date, name As String, Optional location As String = "", Optional point As String = "") As Guid
        Dim id As Guid = Data.Call.CreateCallRecord(start, number, True, name, location, point, "", "", Data.CoreDataProvider.DataGroup, "Lines", 0, 0, 0)
        Data.Call.CompleteCallRecord(id, TimeSpan.FromSeconds(42))
        Return id
    End Function

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Runs a form's private method, e.g. a button's handler.</summary>
    Private Shared Sub Run(target As Object, method As String, ParamArray args As Object())
        If args.Length = 0 Then args = {Nothing, EventArgs.Empty}
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    ''' <summary>A call ringing in on a VX line: its session makes the call record, filled from the caller's last call.</summary>
    Private Shared Function Arrives(number As String) As PhonecallRecord
        Return New XScreen.PhonecallSessionVx(True, number, New Studio With {.ProfileName = "Studio"}, 1).Phonecall
    End Function

    Private Class Studio
        Inherits Service
        Public Overrides Sub Drop(session As PhonecallSession)
        End Sub
    End Class

    ''' <summary>While in use, fills in and OKs each modal dialog of type T that the UI thread opens.</summary>
    Private Shared Function Answer(Of T As Form)(fill As Action(Of T)) As Timer
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each dialog In Application.OpenForms.OfType(Of T)().Where(Function(f) f.Modal).ToList()
                    fill(dialog)
                    Find(Of Button)(dialog, "OK_Button").PerformClick()
                Next
            End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>
    ''' Where a BackgroundWorker reports back to: this UI thread. (Mono's WindowsFormsSynchronizationContext
    ''' posts to the first thread that made one, and each test has a UI thread of its own.)
    ''' </summary>
    Private NotInheritable Class ThisThread
        Inherits Threading.SynchronizationContext
        Private ReadOnly _control As New Control()
        Public Sub New()
            _control.CreateControl()
        End Sub
        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            _control.BeginInvoke(d, state)
        End Sub
    End Class

    Private Shared Sub WaitFor(done As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(20)
        While Not done() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(done())
    End Sub

    <Fact>
    Public Sub CallArrives_RecordCreatedEachDetailSavedAndKnownOnTheNextCall()
        TestSupport.Start()
        Dim number As String = NewNumber()
        Dim session As New XScreen.PhonecallSessionVx(True, number, New Studio With {.ProfileName = "Studio"}, 1)
        Dim pc As PhonecallRecord = session.Phonecall, id As Guid = pc.DbCallGuid
        Assert.Equal(number, Data.Call.GetCallRecord(id).Rows(0)("Number"))
        Assert.Null(pc.Name)
        Dim details As New Dictionary(Of CallLogEventArgs.PropertyType, Object) From {
            {CallLogEventArgs.PropertyType.Name, "Ann Smith"}, {CallLogEventArgs.PropertyType.Location, "Leeds"},
            {CallLogEventArgs.PropertyType.Number, number}, {CallLogEventArgs.PropertyType.Point, "Jazz" & vbCrLf & "and blues"},
            {CallLogEventArgs.PropertyType.Rating, PhonecallRecord.RatingType.Good}, {CallLogEventArgs.PropertyType.Screened, True},
            {CallLogEventArgs.PropertyType.Category, "Music"}, {CallLogEventArgs.PropertyType.PostalAddress, "1 High Street"},
            {CallLogEventArgs.PropertyType.PrizeDetails, "Two tickets"}, {CallLogEventArgs.PropertyType.Gender, PhonecallRecord.GenderType.Female},
            {CallLogEventArgs.PropertyType.AgeCategory, PhonecallRecord.AgeCategory.FortyNineToSixtyFour},
            {CallLogEventArgs.PropertyType.AlertLevel, PhonecallRecord.AlertType.Warning}}
        For Each detail In details
            pc.SignalPropertyChanged(detail.Key, detail.Value)   ' as the call details form does; the session stores it
        Next
        session.CompleteCallRecord()

        Dim row As DataRow = Data.Call.GetCallRecord(id).Rows.Cast(Of DataRow)().Single()
        For Each column In {"Name", "Location", "Number", "Point", "Category", "PostalAddress", "PrizeDetails"}
            Assert.Equal(details(CType([Enum].Parse(GetType(CallLogEventArgs.PropertyType), column), CallLogEventArgs.PropertyType)), row(column))
        Next
        Assert.Equal({4, 2, 5, 1}, {"Rating", "Gender", "Age", "AlertLevel"}.Select(Function(c) CInt(row(c))).ToArray())
        Assert.Equal(True, row("Screened"))
        Assert.InRange(CDbl(row("CallLength")), 0.0, 60.0)

        ' The next call from the number starts with this one's details and its alert.
        Dim nextCall As PhonecallRecord = Arrives(number)
        Assert.NotEqual(id, nextCall.DbCallGuid)
        Assert.Equal({"Ann Smith", "Leeds", "Music"}, {nextCall.Name, nextCall.Location, nextCall.Category})
        Assert.Equal(PhonecallRecord.RatingType.Good, nextCall.Rating)
        Assert.Equal(PhonecallRecord.AlertType.Warning, nextCall.AlertLevel)
    End Sub

    ''' <summary>A caller who rings again from a number without its area code (the test ini's 44 and 20) gets his last details and his alert.</summary>
    <Fact>
    Public Sub CallFromALocalNumber_NextCallGetsItsDetailsAndAlert()
        TestSupport.Start()
        Dim number As String = Random.Next(2000000, 9999999).ToString()
        Dim first As PhonecallRecord = Arrives(number)
        Assert.Equal("20" & number, first.Number)
        first.SignalPropertyChanged(CallLogEventArgs.PropertyType.Name, "Al Local")
        first.SignalPropertyChanged(CallLogEventArgs.PropertyType.Location, "Camden")
        first.SignalPropertyChanged(CallLogEventArgs.PropertyType.AlertLevel, PhonecallRecord.AlertType.Banned)
        Dim nextCall As PhonecallRecord = Arrives(number)
        Assert.Equal({"Al Local", "Camden"}, {nextCall.Name, nextCall.Location})
        Assert.Equal(PhonecallRecord.AlertType.Banned, nextCall.AlertLevel)
    End Sub

    <Fact>
    Public Sub CallerHistory_ByNumberAndByName()
        TestSupport.Start()
        Dim number As String = NewNumber(), name As String = "Caller " & number
        AddCall(number, Now.AddDays(-2), name)
        AddCall(number, Now.AddDays(-1), name, point:="Second" & vbCrLf & "call")
        AddCall(NewNumber(), Now.AddHours(-1), name)
        Data.Call.CreateCallRecord(Now, number, True, name, "", "", "", "", Data.CoreDataProvider.DataGroup, "Lines", 0, 0, 0)   ' still going: not listed
        TestSupport.OnUiThread(
            Sub()
                Using history As New DialogCallerHistory()
                    history.Populate(New TestProvider(), New PhonecallRecord(Guid.Empty) With {.Number = number, .Name = name})
                    Assert.EndsWith(name, Find(Of RadioButton)(history, "RadioButtonByName").Text)
                    Assert.EndsWith(number, Find(Of RadioButton)(history, "RadioButtonByNumber").Text)
                    Dim list = Find(Of ListView)(history, "lvHistory")
                    Assert.Equal(2, list.Items.Count)
                    Assert.Equal("Second / call", list.Items(1).SubItems(4).Text)
                    Find(Of RadioButton)(history, "RadioButtonByName").Checked = True
                    Assert.Equal(3, list.Items.Count)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub CallLog_ByDayByLastHoursAndEachFilter()
        TestSupport.Start()
        Dim day As Date = Today.AddDays(-10 - Random.Next(300)), tag As String = NewNumber(), number As String = NewNumber()
        Dim first As Guid = AddCall(NewNumber(), day.AddHours(9), "Ann " & tag, "Leeds " & tag, "Quiz " & tag)
        Dim second As Guid = AddCall(number, day.AddHours(10), "Bob " & tag, "York " & tag, "Music " & tag)
        AddCall(number, day.AddMinutes(-1), "Day before")
        Data.Call.CreateCallRecord(day.AddHours(11), number, True, "Going on", "", "", "", "", Data.CoreDataProvider.DataGroup, "Lines", 0, 0, 0)
        Dim recent As Guid = AddCall(number, Now.AddMinutes(-90), "Recent " & tag)
        TestSupport.OnUiThread(
            Sub()
                Using log As New FormCallLog() With {.CallProvider = New TestProvider()}
                    Dim listed = Function() Find(Of ListView)(log, "ListViewCallLog").Items.Cast(Of ListViewItemCallLog)().Select(Function(i) i.Phonecall.DbCallGuid).OrderBy(Function(g) g).ToArray()
                    Dim recentHours = Find(Of CheckBox)(log, "CheckBoxRecentCalls")
                    recentHours.Checked = False
                    log.SelectedDay = day
                    Assert.Equal({first, second}.OrderBy(Function(g) g), listed())
                    Dim filter = Find(Of ComboBox)(log, "cboFilter")
                    For Each f In {Tuple.Create(1, "York " & tag, second), Tuple.Create(2, "Ann " & tag, first), Tuple.Create(3, number.Substring(3), second), Tuple.Create(4, "Quiz " & tag, first)}
                        Find(Of TextBox)(log, "txtFilter").Text = f.Item2
                        filter.SelectedIndex = f.Item1   ' Location, Name, Number, Point
                        Assert.Equal({f.Item3}, listed())
                    Next
                    Run(log, "btnClear_Click")
                    Assert.Equal(2, listed().Length)

                    Find(Of NumericUpDown)(log, "NumericUpDownRecentHours").Value = 2
                    recentHours.Checked = True
                    Assert.Contains(recent, listed())
                    Assert.DoesNotContain(second, listed())
                    ' A call that has just ended is added when the provider reports it.
                    Dim ended As Guid = AddCall(number, Now.AddSeconds(-5), "Just ended")
                    log._CallProvider_CallLogEntry(Nothing, New CallLogEventArgs(ended, Guid.Empty, CallLogEventArgs.Change.added))
                    Assert.Contains(ended, listed())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Directory_GroupsAddEditDeleteAndLookupByNumber()
        TestSupport.Start()
        Dim group As String = "Guests " & NewNumber(), number As String = NewNumber()
        Data.Directory.CreateDirectoryRecord(NewNumber(), "Zoe", "", "", group)
        TestSupport.OnUiThread(
            Sub()
                Using directory As New FormDirectory() With {.CallProvider = New TestProvider()}
                    directory.Show()
                    Threading.SynchronizationContext.SetSynchronizationContext(New ThisThread())
                    directory.Clear(group)
                    Assert.Equal(group, Find(Of ComboBox)(directory, "ComboBoxGroup").Text)
                    Dim list = Find(Of ListView)(directory, "ListViewDirectory")
                    WaitFor(Function() list.Items.Count = 1)

                    Using Answer(Of DialogDirectory)(Sub(d) Find(Of TextBox)(d, "TextBoxNotes").Text = "Regular")
                        directory.CreateEntry("Ann", "Leeds", number)
                    End Using
                    Dim entry As DataRow = Data.Directory.GetDirectoryRecord(number)
                    Assert.Equal({"Ann", "Leeds", "Regular", group}, {entry("Name"), entry("Location"), entry("Notes"), entry("DirectoryGroup")})
                    Dim item = list.Items.Cast(Of ListViewItemDirectory)().Single(Function(i) i.Number = number)

                    Using Answer(Of DialogDirectory)(Sub(d) Find(Of TextBox)(d, "TextBoxName").Text = "Ann Smith")
                        Run(directory, "EditEntry", item)
                    End Using
                    Assert.Equal("Ann Smith", Data.Directory.GetDirectoryRecord(number)("Name"))
                    Assert.Equal("Ann Smith", item.SubItems(1).Text)

                    Run(directory, "DeleteEntry", item)
                    Assert.Null(Data.Directory.GetDirectoryRecord(number))
                    Assert.Equal(1, list.Items.Count)
                End Using
            End Sub)
        Assert.Contains(group, Data.Directory.GetDirectories().Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("directoryGroup"))))
    End Sub

    <Fact>
    Public Sub Alerts_SetInTheDialogAndShownOnTheNextCall()
        TestSupport.Start()
        Dim number As String = NewNumber()
        AddCall(number, Now.AddMinutes(-30), "Pest")
        TestSupport.OnUiThread(
            Sub()
                Using alerts As New DialogAlerts()
                    alerts.Show()
                    Dim list = Find(Of ListView)(alerts, "ListView1")
                    Find(Of TextBox)(alerts, "TextBoxNumber").Text = number
                    For Each level In {PhonecallRecord.AlertType.Banned, PhonecallRecord.AlertType.Warning}
                        Find(Of ComboBox)(alerts, "ComboBoxAlertLevel").SelectedIndex = level - 1
                        Run(alerts, "ButtonAdd_Click")
                        Assert.Equal(level.ToString(), list.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = number).SubItems(1).Text)
                        Assert.Equal(level, Arrives(number).AlertLevel)
                    Next
                    list.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = number).Checked = True
                    Run(alerts, "Button1_Click")   ' clear the checked numbers
                    Assert.DoesNotContain(number, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
                End Using
            End Sub)
        Assert.Equal(PhonecallRecord.AlertType.None, Arrives(number).AlertLevel)
    End Sub

    <Fact>
    Public Sub Export_ChosenTablesAndColumnsToCsvAndProfiles()
        TestSupport.Start()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "export-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(VelroTo.Common.Log.CommonApplicationData)
        VelroTo.Common.Settings.IniFile.SaveIniSetting(TestApplicationType.IniFile, "export", "directory", folder)
        Dim number As String = NewNumber(), profile As String = "calls " & number
        AddCall(number, Now, "Exported, " & number)
        Data.Alert.UpdateAlertLevel(number, PhonecallRecord.AlertType.Banned)
        Dim node = Function(tree As TreeView, path As String) tree.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of TreeNode)())).Single(Function(n) n.FullPath = path)
        TestSupport.OnUiThread(
            Sub()
                Using export As New DialogExport()
                    export.Show()
                    Dim tree = Find(Of TreeView)(export, "ExportTreeView")
                    node(tree, "Directory").Checked = False
                    node(tree, "CallRecording").Checked = False
                    For Each column As TreeNode In node(tree, "Call").Nodes
                        column.Checked = column.Text = "Number" OrElse column.Text = "Name"
                    Next
                    Find(Of CheckBox)(export, "chkOutputColumnHeaders").Checked = True
                    Using Answer(Of DialogExportSave)(Sub(d) Find(Of TextBox)(d, "txtTitle").Text = profile)
                        Run(export, "ButtonExportSave_Click")
                    End Using
                    Threading.SynchronizationContext.SetSynchronizationContext(New ThisThread())   ' (after the modal dialog, which sets its own)
                    Run(export, "btnExport_Click")
                    WaitFor(Function() export.Enabled)
                End Using
                Using export As New DialogExport()
                    export.Show()
                    Dim tree = Find(Of TreeView)(export, "ExportTreeView")
                    Find(Of ComboBox)(export, "cboSavedExport").SelectedItem = profile
                    Run(export, "buttonExportLoad_Click")
                    Assert.Equal({False, True, True, False}, {"Directory", "Call\Number", "Call\Name", "Call\StartTime"}.Select(Function(p) node(tree, p).Checked).ToArray())
                End Using
            End Sub)
        Dim calls As String() = File.ReadAllLines(Path.Combine(folder, "Call.csv"))
        Assert.Equal("Number,Name", calls(0))
        Assert.Contains(number & ",""Exported, " & number & """", calls)   ' a comma quotes the value
        Assert.Contains(number & ",2", File.ReadAllLines(Path.Combine(folder, "Alert.csv")))
        Assert.False(File.Exists(Path.Combine(folder, "Directory.csv")))

        ' A column that fails part way, then a file that can't be opened, is reported, not "Export Complete".
        Directory.CreateDirectory(Path.Combine(folder, "Directory.csv"))
        TestSupport.OnUiThread(
            Sub()
                Using export As New DialogExport()
                    export.Show()
                    Dim tree = Find(Of TreeView)(export, "ExportTreeView")
                    Find(Of ComboBox)(export, "cboSavedExport").SelectedItem = profile
                    Run(export, "buttonExportLoad_Click")
                    node(tree, "Call\Name").Text = "Missing"
                    Threading.SynchronizationContext.SetSynchronizationContext(New ThisThread())
                    For Each table In {"Call", "Directory"}
                        node(tree, table).Checked = True
                        Run(export, "btnExport_Click")
                        WaitFor(Function() export.Enabled)
                        Assert.NotEqual("Export Complete", Find(Of Label)(export, "labelExportProgress").Text)
                    Next
                End Using
            End Sub)
        File.Delete(Path.Combine(VelroTo.Common.Log.CommonApplicationData, profile & ".soloExport"))
    End Sub

    <Fact>
    Public Sub Locations_ImportedFromLocationsBinAndLookedUp()
        TestSupport.Start()
        Directory.CreateDirectory(VelroTo.Common.Log.CommonApplicationData)
        Dim bin As String = Path.Combine(VelroTo.Common.Log.CommonApplicationData, "locations.bin")
        File.WriteAllLines(bin, {"VERSION" & vbTab & "9.1.0" & vbTab, "41" & vbTab & "Switzerland" & vbTab, "4144" & vbTab & "Zurich" & vbTab & "Switzerland", "44161" & vbTab & "Manchester" & vbTab & "United Kingdom"})
        Data.Locations.ImportLocations()
        Assert.False(File.Exists(bin))
        Assert.Equal("Zurich, Switzerland", Data.Locations.GetInternationalLocation("41441234567", True))   ' spLookupLocation: longest area code
        Assert.Equal("Switzerland", Data.Locations.GetInternationalLocation("41221234567", False))
        Assert.Equal("Manchester", Data.Locations.GetInternationalLocation("441611234567", False))
        Assert.Equal("", Data.Locations.GetInternationalLocation("99123", True))
        Assert.Equal("4144", Data.Locations.LookupLocationInformation("Switzerland", "CH", "", "zur")("AreaCode"))
        Assert.Equal("44161", Data.Locations.LookupLocationInformation("", "", "manchester", "")("AreaCode"))
        ' A local number gets the country and area code, not the international prefix.
        Assert.Equal(Data.Locations.GetInternationalAreaCode(Data.Locations.CountryCode, Data.Locations.LongDistanceCode, Data.Locations.AreaCode) & "7946000", Data.Locations.GetInternationalNumber("7946000"))

        ' A file of the same version is not imported again.
        File.WriteAllLines(bin, {"VERSION" & vbTab & "9.1.0" & vbTab, "41" & vbTab & "Schweiz" & vbTab})
        Data.Locations.ImportLocations()
        Assert.False(File.Exists(bin))
        Assert.Equal("Switzerland", Data.Locations.GetInternationalLocation("41221234567", False))
    End Sub

    ''' <summary>
    ''' The errors the data layer reports: more than one row where one is expected; and, on a second stand-in
    ''' started here, a command over its timeout and a connection lost when the server stops, until it is back.
    ''' </summary>
    <Fact>
    Public Sub Errors_MoreThanOneRowTimeoutAndLostConnection()
        TestSupport.Start()
        Dim number As String = NewNumber()
        Data.Directory.CreateDirectoryRecord(number, "One", "", "", "General")
        Data.Directory.CreateDirectoryRecord(number, "Two", "", "", "General")
        Using command As New Data.KiteCommandProvider("SELECT * FROM Directory WHERE [number]=@number")
            command.AddParameter("@number", number)
            Assert.Throws(Of InvalidConstraintException)(Sub() Data.CoreDataProvider.Instance.GetDataRow(command.Instance))
        End Using

        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "010_XScreenCore"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Dim schemaFile As String = Path.Combine(root, "010_XScreenCore/src/Data/Schema.sql"), dbFile As String = Path.GetTempFileName()
        Dim engine As New SqlServerStandIn.SqlEngine(schemaFile, dbFile)
        Dim server As New SqlServerStandIn.TdsServer(engine, 0)
        server.Start()
        Dim provider As New Data.CoreDataProvider("server=127.0.0.1," & server.Port & ";database=Solo;User Id=sa;Password=x;Connection Timeout=5", "SqlServer")
        Dim count = Function()
                        Using command As New Data.KiteCommandProvider("SELECT COUNT(*) FROM Alert")
                            Return provider.ExecuteScalar(command.Instance)
                        End Using
                    End Function
        Try
            ' Another program holds the database file: the write waits, and gives up after its 1 s timeout.
            Dim holder As New SqlServerStandIn.SqlEngine(schemaFile, dbFile)
            holder.Execute("BEGIN EXCLUSIVE", Nothing)
            Using write As New Data.KiteCommandProvider("INSERT INTO Alert([Number], AlertLevel) VALUES(@number, @alertLevel)")
                write.CommandTimeout = 1
                write.AddParameter("@number", number)
                write.AddParameter("@alertLevel", 1)
                Dim started As Date = Now
                Assert.IsType(Of SqlClient.SqlException)(Assert.ThrowsAny(Of Exception)(Sub() provider.Execute(write.Instance)).InnerException)
                Assert.InRange((Now - started).TotalSeconds, 0.9, 5)
            End Using
            holder.Execute("ROLLBACK", Nothing)
            Assert.Equal(1, count())   ' the write went through once the file was free; the next command has a fresh connection

            Dim port As Integer = server.Port
            server.Stop()
            Assert.IsType(Of SqlClient.SqlException)(Assert.ThrowsAny(Of Exception)(Sub() count()).InnerException)
            server = New SqlServerStandIn.TdsServer(engine, port)
            server.Start()
            Dim deadline As Date = Now.AddSeconds(30)   ' SqlClient waits a few seconds before it connects again
            Dim back As Boolean = False
            While Not back AndAlso Now < deadline
                Try
                    back = count() = 1
                Catch ex As Exception
                    Threading.Thread.Sleep(500)
                End Try
            End While
            Assert.True(back)
        Finally
            server.Stop()
            File.Delete(dbFile)
        End Try
    End Sub

    ''' <summary>The README's example: SqlTableSync makes a DataSet's missing tables, in one transaction.</summary>
    <Fact>
    Public Sub SqlTableSync_CreatesMissingTables()
        TestSupport.Start()
        Dim ds As New DataSet()
        Dim notes As DataTable = ds.Tables.Add("Note" & Random.Next(100000))
        notes.Columns.Add("Id", GetType(Integer))
        notes.Columns.Add("Text", GetType(String)).MaxLength = 200
        notes.PrimaryKey = {notes.Columns("Id")}
        Dim progress As New List(Of String)
        Using sync As New VelroTo.Sql.SqlTableSync(ds, Data.CoreDataProvider.Instance.ConnectionString.ConnectionString, AddressOf progress.Add)
            sync.CheckTables()
        End Using
        Assert.Contains("Creating table", progress)
        Assert.True(progress.Count > 0)
        Using command As New Data.KiteCommandProvider("INSERT INTO " & notes.TableName & "(Id, Text) VALUES(@id, @text)")
            command.AddParameter("@id", 1)
            command.AddParameter("@text", "hello")
            Assert.Equal(1, Data.CoreDataProvider.Instance.Execute(command.Instance))
        End Using
    End Sub

End Class
