Imports System.ComponentModel
Imports VelroTo.Common
Imports VelroTo.Common.Settings

<Collection("LicenseManager")>
Public Class CommonTests

    <Fact>
    Public Sub IniFile_RoundTripWithSectionsAndDefaults()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".ini")
        Try
            Assert.Equal("dflt", IniFile.GetIniSetting(file, "xscreen", "language", "dflt"))
            IniFile.SaveIniSetting(file, "xscreen", "language", "nl-NL")
            IniFile.SaveIniSetting(file, "data", "calldb", "server=127.0.0.1,1433")
            IniFile.SaveIniSetting(file, "xscreen", "lines", "4")
            IniFile.SaveIniSetting(file, "XScreen", "Language", "de-DE")
            Assert.Equal("de-DE", IniFile.GetIniSetting(file, "xscreen", "language", ""))
            Assert.Equal("4", IniFile.GetIniSettingW(file, "xscreen", "lines", ""))
            Assert.Equal("server=127.0.0.1,1433", IniFile.GetIniSetting(file, "data", "calldb", ""))
            Assert.Equal("x", IniFile.GetIniSetting(file, "data", "language", "x"))
            Assert.Equal("y", IniFile.GetIniSetting(file, "none", "lines", "y"))
            Assert.Equal(3, IO.File.ReadAllLines(file).Count(Function(l) l.Contains("=")))

            Using s As New MemoryStream(Text.Encoding.UTF8.GetBytes(IO.File.ReadAllText(file)))
                Assert.Equal("4", IniFile.GetIniSettingW(s, "xscreen", "lines", ""))
                Assert.Equal("de-DE", IniFile.GetIniSettingW(s, "xscreen", "language", ""))
                Assert.Equal("z", IniFile.GetIniSettingW(s, "data", "missing", "z"))
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub Log_WritesLinesAtOrBelowTheSwitchLevel()
        Log.CreateInstance()
        Dim logFile As String = Directory.GetFiles(Log.Instance.LogFileFolder, "*.log").Single()
        Dim sw As New SwitchLog("Test", "Test", TraceLevel.Warning, Nothing)
        sw.WriteWarning("warn {0} {1}", 1, "two")
        sw.WriteVerbose("hidden")
        Log.CloseInstance()
        sw.WriteError("after close")
        Dim text As String = IO.File.ReadAllText(logFile)
        Assert.Contains("Test: warn 1 two", text)
        Assert.DoesNotContain("hidden", text)
        Assert.DoesNotContain("after close", text)
        Assert.Null(Log.Instance)
        IO.File.Delete(logFile)
    End Sub

    <Fact>
    Public Sub SimpleAES_RoundTrip()
        Dim plain As String = "[request]" & vbCrLf & "contactemail=a@example.com" & vbCrLf & "sitename=Zürich"
        Dim cipher As String = New SimpleAES().Encrypt(plain)
        Assert.DoesNotContain("contactemail", cipher)
        Assert.Equal(plain, New SimpleAES().Decrypt(cipher))
    End Sub

    Private Class KeyContext
        Inherits LicenseContext
        Private ReadOnly _keys As New Dictionary(Of Type, String)

        Public Overrides Sub SetSavedLicenseKey(type As Type, key As String)
            _keys(type) = key
        End Sub

        Public Overrides Function GetSavedLicenseKey(type As Type, resourceAssembly As Reflection.Assembly) As String
            Dim key As String = Nothing
            _keys.TryGetValue(type, key)
            Return key
        End Function
    End Class

    <Fact>
    Public Sub LicenseProvider_RefusesWithoutKeyAndGrantsTheContextKey()
        Dim saved As LicenseContext = LicenseManager.CurrentContext
        Try
            Dim context As New KeyContext()
            LicenseManager.CurrentContext = context
            Assert.Throws(Of LicenseException)(Function() New VelroTo.Sql.SqlDataProvider())
            context.SetSavedLicenseKey(GetType(VelroTo.Sql.SqlDataProvider), "test key")
            Assert.NotNull(New VelroTo.Sql.SqlDataProvider())
        Finally
            LicenseManager.CurrentContext = saved
        End Try
    End Sub

End Class
