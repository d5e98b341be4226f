Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports VelroTo.Common.Settings
Imports XScreen.Core

''' <summary>The program's start (FormMainXScreen's Load) on a machine with no licence, against the VX stand-in.</summary>
<Collection("XScreen.Core Globals")>
Public Class StartTests

    <Fact>
    Public Sub Start_WithoutLicence_OpensTheLicenceDialogWithTheVxHardwareId_AndCancelEnds()
        TestSupport.Start()
        Assert.False(File.Exists(Globals.LicenseFile))
        Dim ini As String = File.ReadAllText(TestApplicationType.IniFile)
        Dim localIp As IPAddress = Globals.LocalIp, lite As Boolean = Licensing.Lite
        Using vx As New VxServerStandIn.VxServer(IPAddress.Parse("127.0.0.97")) With {.Password = "pw"}
            vx.Start()
            Try
                For Each kv In {"address=127.0.0.97", "user=user", "password=pw", "callprovider=vx"}
                    IniFile.SaveIniSetting(TestApplicationType.IniFile, "xscreen", kv.Split("="c)(0), kv.Split("="c)(1))
                Next
                Dim seen As New List(Of String), shownId As String = Nothing, splash As Boolean, mainShown As Boolean
                TestSupport.OnUiThread(
                    Sub()
                        Using timer As New Timer With {.Interval = 100}, form As New FormMainXScreen
                            AddHandler form.VisibleChanged, Sub() mainShown = mainShown OrElse form.Visible
                            AddHandler timer.Tick,
                                Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                        seen.Add(f.GetType().Name)
                                        If TypeOf f Is DialogLicenseXScreen Then
                                            splash = Globals.SplashScreen IsNot Nothing AndAlso Globals.SplashScreen.Visible
                                            shownId = f.Controls.OfType(Of TextBox)().Single(Function(t) t.ReadOnly).Text
                                        End If
                                        f.DialogResult = DialogResult.Cancel
                                    Next
                                End Sub
                            timer.Start()
                            Application.Run(form)   ' Load ends in ApplicationExit, which ends this thread's loop
                            Assert.True(form.IsDisposed)   ' closed by Application.Exit
                        End Using
                    End Sub)
                Assert.Equal({"DialogLicenseXScreen"}, seen.ToArray())
                Assert.True(splash)
                Assert.False(mainShown)
                ' The id is made from the stand-in's uid (as the VX reports it, "-"-joined) and this machine's MAC.
                Dim mac As String = String.Join("-", Enumerable.Range(0, 6).Select(Function(i) vx.Mac.Substring(2 * i, 2)))
                Using sha As New SHA1Managed
                    Dim expected = Convert.ToBase64String(sha.ComputeHash(Encoding.ASCII.GetBytes("XScreen" & mac & "|" & New LicenseIdVx().LocalMacAddress)))
                    Assert.Equal(expected, shownId)
                End Using
                Assert.False(File.Exists(Globals.LicenseFile))
            Finally
                File.WriteAllText(TestApplicationType.IniFile, ini)
                Globals.SetLocalIp(localIp)
                Licensing.Lite = lite
                Globals.SplashScreen = Nothing
            End Try
        End Using
    End Sub

End Class
