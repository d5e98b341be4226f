Imports System.Data.SqlClient
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports XScreen.Core

''' <summary>
''' The program's own classes (010) against the outside-service stand-ins in stubs/: licence web service,
''' SMTP, geo-IP lookups, Patton gateway. All of them listen on one 127.17.x.y address per test process (so
''' that two test runs do not meet); SMTP and Patton on the ports the program uses (25 and 23).
''' </summary>
<Collection("XScreen.Core Globals")>
Public Class ServicesTests
    Private Shared ReadOnly Address As String = TestSupport.Address

    Private Shared ReadOnly Setup As Lazy(Of SqlServerStandIn.TdsServer) = TestSupport.Database

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Runs a form's private event handler, as its button would.</summary>
    Private Shared Sub Click(form As Form, handler As String)
        form.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub LicenceService_RefusesTheCheckAndTheRequest()
        Dim sql = Setup.Value
        Dim service As New LicenseServiceStandIn.LicenseServer(Address, 8017)
        service.Start()
        Try
            ' The program's proxy, late bound so that this project needs no System.Web.Services reference.
            Dim proxy As Object = Activator.CreateInstance(GetType(Globals).Assembly.GetType("XScreen.Core.SoloLicenseWebApi.SoloLicense"))
            Assert.Equal(service.Url, CStr(proxy.Url))   ' from [licensing] url
            Dim release As String = Nothing
            Assert.False(proxy.CheckLicense_20("ID-1", "00:11:22:33:44:55", "licence text", "1.0.0.0", release))  ' the startup check's call
            Dim pending As Boolean = True
            Assert.Null(proxy.RetrieveLicense_2("ID-1", pending))
            Assert.False(pending)

            TestSupport.OnUiThread(
                Sub()
                    Using dialog As New DialogLicenseXScreen("ID-1", New FakeLicenseId(), ILicenseId.Type.XScreen), answers As New DialogAnswerer(Nothing)
                        Dim box = Function(field As String) CType(GetType(DialogLicenseXScreen).GetField(field, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), TextBox)
                        box("_Email").Text = "studio@example.org"
                        box("_Site").Text = "abc"   ' too short: refused before the service is asked
                        Click(dialog, "RequestLicense")
                        box("_Site").Text = "studio@example.org"
                        Click(dialog, "RequestLicense")
                        Assert.Equal(2, answers.Answered.Count)   ' and the "request could not be submitted" box
                        Assert.Contains("at least 4 characters", answers.Answered(0))
                    End Using
                End Sub)
            Assert.Equal({"CheckLicense_20", "RetrieveLicense_2", "RequestLicenseXScreen2"}, service.Calls.ToArray())
            Assert.False(File.Exists(Globals.LicenseFile))
        Finally
            service.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub PrizeEmail_ReachesTheSmtpServer()
        Dim sql = Setup.Value
        Dim folder As String = Path.Combine(TestApplicationType.Folder, "mail")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Dim smtp As New SmtpStandIn.SmtpServer(Address, 25, folder)
        smtp.Start()
        Try
            Using details As New FormCallDetails()
                Dim pc As New PhonecallRecord(Guid.NewGuid()) With {.Name = "Jane Caller", .Number = "01611234567", .PostalAddress = "1 High Street", .PrizeDetails = "Concert tickets"}
                details.SetCall(pc, Nothing, False, False, True)
                Click(details, "ButtonSendPrizeInfo_Click")
            End Using
            Dim message As String = File.ReadAllText(Directory.GetFiles(folder, "*.eml").Single())
            Assert.Contains("Return-Path: <studio@example.org>", message)
            Assert.Contains("X-Envelope-To: prizes@example.org", message)
            Assert.Contains("Jane Caller", message)
            Assert.Contains("Concert tickets", message)
            Assert.DoesNotContain("%prize", message)
        Finally
            smtp.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub FirstTimeLocation_LookupFillsTheIni()
        Dim sql As SqlServerStandIn.TdsServer = Setup.Value
        Using cn As New SqlConnection("server=127.0.0.1," & sql.Port & ";database=Solo;User Id=sa;Password=x;Connection Timeout=5"), cmd As New SqlCommand("INSERT INTO Locations(AreaCode, Location, Country) VALUES(@a, @l, @c)", cn)
            cmd.Parameters.AddWithValue("@a", "44161")
            cmd.Parameters.AddWithValue("@l", "Manchester")
            cmd.Parameters.AddWithValue("@c", "United Kingdom")
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        Dim table As String = Path.Combine(TestApplicationType.Folder, "geo.txt")
        File.WriteAllText(table, "127." & vbTab & "GB" & vbTab & "United Kingdom" & vbTab & "England" & vbTab & "Manchester" & vbLf)
        Dim geo As New GeoIpStandIn.GeoIpServer(Address, 8018, table)
        geo.Start()
        Dim ini As String = TestApplicationType.IniFile, before As String = File.ReadAllText(ini)
        Try
            Using dialog As New DialogFirstTimeLocationSettings()
                dialog.Show()
                Dim deadline As Date = Now.AddSeconds(20)
                While Find(Of TextBox)(dialog, "TextBoxCountryCode").Text = "" AndAlso Now < deadline
                    Application.DoEvents()
                End While
                Assert.Equal("161", Find(Of TextBox)(dialog, "TextBoxLocalAreaCode").Text)
                Find(Of TextBox)(dialog, "TextBoxPrefix").Text = "9"
                Click(dialog, "ButtonOK_Click")
            End Using
            Assert.Equal("44", VelroTo.Common.Settings.IniFile.GetIniSetting(ini, "regional", "CountryCode", ""))
            Assert.Equal("161", VelroTo.Common.Settings.IniFile.GetIniSetting(ini, "regional", "AreaCode", ""))
            Assert.Equal("00", VelroTo.Common.Settings.IniFile.GetIniSetting(ini, "regional", "InternationalCode", ""))
            Assert.Equal("9", VelroTo.Common.Settings.IniFile.GetIniSetting(ini, "xscreen", "outbounddialprefix", ""))
        Finally
            geo.Stop()
            File.WriteAllText(ini, before)   ' the other tests dial without the prefix
        End Try
    End Sub

    <Fact>
    Public Sub PattonConfig_StatusReadAndConfigWritten()
        Dim sql = Setup.Value
        Dim patton As New PattonStandIn.PattonServer(Address, 23, "admin", "secret")
        patton.Start()
        Dim cfg As String = Path.Combine(TestApplicationType.Folder, "gateway.cfg")
        File.WriteAllLines(cfg, {"# FXO ports", "port fxo 0 0", "  bind interface IF_FXO00 switch", "  no shutdown", "", "port fxo 0 1", "  shutdown"})
        Dim localIp As IPAddress = Globals.LocalIp
        Globals.SetLocalIp(IPAddress.Parse(Address))
        Try
            Using dialog As New DialogPattonConfig(), answers As New DialogAnswerer(cfg)
                dialog.Show()
                Find(Of TextBox)(dialog, "TextBoxUsername").Text = "admin"
                Find(Of TextBox)(dialog, "TextBoxPassword").Text = "secret"
                Find(Of MaskedTextBox)(dialog, "MaskedTextBoxStatus4").Text = Address.Split("."c)(3)
                Find(Of MaskedTextBox)(dialog, "MaskedTextBox5").Text = Address.Split("."c)(3)
                Dim status = Find(Of ListView)(dialog, "ListViewStatus")
                Click(dialog, "ButtonStatus_Click")
                Assert.Equal(PattonStandIn.PattonServer.FxoPorts, status.Items.Count)
                Assert.Equal("Unbound", status.Items(0).SubItems(1).Text)

                Click(dialog, "ButtonLoadConfig_Click")   ' file chosen, "save changes?" Yes, session log OK
                Assert.Equal(3, answers.Answered.Count)
                Assert.Equal({"port fxo 0 0", "  bind interface IF_FXO00 switch", "  no shutdown", "port fxo 0 1", "  shutdown"}, patton.StartupConfig.ToArray())

                Click(dialog, "ButtonStatus_Click")   ' after the reload
                Assert.Equal("Connected", status.Items(0).SubItems(1).Text)
                Assert.Equal("Idle", status.Items(0).SubItems(2).Text)
                Assert.Equal("Disabled", status.Items(1).SubItems(1).Text)
                Assert.Equal("Blocked", status.Items(1).SubItems(2).Text)
            End Using
        Finally
            patton.Stop()
            Globals.SetLocalIp(localIp)
        End Try
    End Sub

    ''' <summary>
    ''' Answers the modal dialogs the program opens on this thread: an open-file dialog gets fileName,
    ''' a message box is answered Yes (closing an OK box as well) and its text kept in Answered.
    ''' </summary>
    Private NotInheritable Class DialogAnswerer
        Implements IDisposable
        Public ReadOnly Answered As New List(Of String)
        Private ReadOnly _timer As New Timer With {.Interval = 100}
        Private ReadOnly _seen As New HashSet(Of Form)

        Public Sub New(fileName As String)
            AddHandler _timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                        ' Mono's file dialog form: from its second tick on (once it has read its folder) its
                        ' FileDialog is told the file and its folder, then Open is clicked.
                        Dim dialog = TryCast(f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), FileDialog)
                        If dialog Is Nothing Then
                            f.DialogResult = DialogResult.Yes
                        ElseIf Not _seen.Add(f) Then
                            GetType(FileDialog).GetMethod("SetFileAndDirectory", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, New Object() {fileName})
                            f.BeginInvoke(New MethodInvoker(AddressOf CType(f.AcceptButton, Button).PerformClick))  ' after this tick
                        Else
                            Continue For
                        End If
                        Answered.Add(If(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)), f.Text))   ' Mono's message box keeps its text there
                    Next
                End Sub
            _timer.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Dispose()
        End Sub
    End Class

    Private NotInheritable Class FakeLicenseId
        Implements ILicenseId
        Public Function GetUniqueId() As String Implements ILicenseId.GetUniqueId
            Return "ID-1"
        End Function
        Public Function GetProviderUniqueId() As String Implements ILicenseId.GetProviderUniqueId
            Return "PROVIDER-1"
        End Function
        Public Function GetLocalUniqueId() As String Implements ILicenseId.GetLocalUniqueId
            Return "LOCAL-1"
        End Function
        Public Function CheckUniqueId(licensedUniqueId As String) As String Implements ILicenseId.CheckUniqueId
            Return Nothing
        End Function
        Public Function GetApplicationType() As ILicenseId.Type Implements ILicenseId.GetApplicationType
            Return ILicenseId.Type.XScreen
        End Function
        Public ReadOnly Property CallProviderMacAddress As String = "00:11:22:33:44:55" Implements ILicenseId.CallProviderMacAddress
        Public ReadOnly Property LocalMacAddress As String = "00:11:22:33:44:66" Implements ILicenseId.LocalMacAddress
        Public ReadOnly Property LockedMaster As Boolean = False Implements ILicenseId.LockedMaster
    End Class
End Class
