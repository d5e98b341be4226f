Imports VelroTo.Common
Imports VelroTo.Common.Settings

''' <summary>
''' Holds the licence state as shared fields that every part of the application reads. LoadLicense
''' fills them from the signed licence file, while LoadBuddyLicense and UpdateBuddyLicense fill them
''' for a buddy installation. CheckForUpdate and AboutToExpire read them afterwards, so those two
''' must be called only after a load.
''' </summary>
Public NotInheritable Class Licensing

    ' Public key used to test licenses
    ' Even if the end-user cracks Xscreen and builds their own license file they will not be able to
    ' create their own Digital Signature because they do not have the Private Key
    Private Const LICENSEPUBLICKEY As String = "<RSAKeyValue><Modulus>qIyIdTYu1sHUiO0k4mlogeOrMQBqSnGmSDgTfICwnrEBorYEZ91aDWY8hHT19U+sdXnHX6lCRGomSF6zNGJHwSUWR8go7m+O3nZDbMAeHk+eWBqyvVsiSflVsDiq5wlbifBDdUVL1Zv4uV/HLtG83qtb30S55RftfTmnbVVs+fE=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    ''' <summary>
    ''' Fixed at 5, separately from any value in the licence file.
    ''' </summary>
    Public Const MaxLiteAlerts As Integer = 5 ' the maximum number of end points a Lite opertaor can make an alert call to
    Public Shared Name As String
    Public Shared Buddy As Boolean
    Public Shared MaxLines As Integer
    Public Shared MaxDevices As Integer
    Public Shared MaxMOH As Integer
    Public Shared Expires As DateTime
    Public Shared BuddiesAllowed As Integer
    Public Shared ReleaseVersion As Version
    Public Shared UpdateAvailable As Boolean
    Public Shared HD As Boolean
    ''' <summary>
    ''' Compared in LoadLicense with the application type the caller passes in; a licence for
    ''' another type is rejected.
    ''' </summary>
    Public Shared Type As ILicenseId.Type

    ''' <summary>
    ''' Can be true because the licence says so, because the licence has expired under the XScreen
    ''' flavour, because of the /LITE command-line switch or because of the settings file.
    ''' </summary>
    Public Shared Lite As Boolean
    ''' <summary>
    ''' Set as soon as the signature is verified, even if LoadLicense later returns False or throws.
    ''' </summary>
    Public Shared LicenseUniqueId As String

    ''' <summary>
    ''' Gives a buddy installation fixed defaults instead of a licence file: no lines, no expiry, no
    ''' buddies of its own, and 4 devices for XScreen or 2 for any other type. Lite, MaxMOH and the
    ''' version fields are not touched here.
    ''' </summary>
    Public Shared Sub LoadBuddyLicense(ByVal applicationType As ILicenseId.Type)
        Name = ""
        Buddy = True
        MaxLines = 0
        Select Case applicationType
            Case ILicenseId.Type.XScreen : MaxDevices = 4
            Case Else : MaxDevices = 2
        End Select
        ' DateTime.MaxValue keeps the Expires < Now test and AboutToExpire's one-month test from
        ' ever firing for a buddy.
        Expires = DateTime.MaxValue
        BuddiesAllowed = 0
        HD = False
        Type = applicationType
    End Sub
    ''' <summary>
    ''' Overwrites only name, HD, Lite and MaxLines, so the defaults from LoadBuddyLicense should be
    ''' set first.
    ''' </summary>
    Public Shared Sub UpdateBuddyLicense(ByVal name As String, ByVal hd As Boolean, ByVal lite As Boolean, ByVal maxLines As Integer)
        Licensing.Name = name
        Licensing.HD = hd
        Licensing.Lite = lite
        Licensing.MaxLines = maxLines
    End Sub

    ''' <summary>
    ''' Decrypts an encrypted licence request with SimpleAES and reads five keys from its [request]
    ''' section into an XScreenLicenseRequest; any key that is absent comes back as an empty string.
    ''' </summary>
    Friend Shared Function DecryptOriginalRequest(ByVal encrytpedRequest As String) As XScreenLicenseRequest
        Dim ede As New VelroTo.Common.SimpleAES()
        Dim decryptedRequest As String = ede.Decrypt(encrytpedRequest)
        Dim lr As New XScreenLicenseRequest()
        ' The position is rewound before each lookup so that every key is searched from the start
        ' of the decrypted text.
        Using s As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(decryptedRequest))
            s.Position = 0
            lr.EmailAddress = IniFile.GetIniSettingW(s, "request", "contactemail", "")
            s.Position = 0
            lr.Site = IniFile.GetIniSettingW(s, "request", "sitename", "")
            s.Position = 0
            lr.Country = IniFile.GetIniSettingW(s, "request", "country", "")
            s.Position = 0
            lr.Dealer = IniFile.GetIniSettingW(s, "request", "dealer", "")
            s.Position = 0
            lr.Notes = IniFile.GetIniSettingW(s, "request", "notes", "")
        End Using
        Return lr
    End Function

    ''' <summary>
    ''' Returns False only when CheckUniqueId yields no service key. Signature, wrong-type, expiry
    ''' and web-service rejections throw LicensingException, and success returns True after all
    ''' shared fields are filled.
    ''' </summary>
    Public Shared Function LoadLicense(ByVal CheckUniqueId As ILicenseId.CheckUniqueIdDelegate, ByVal applicationType As ILicenseId.Type) As Boolean
        ' Load license file
        Dim brokenLicense As String = My.Computer.FileSystem.ReadAllText(Globals.LicenseFile)
        ' The file holds Base64 text. Once decoded, it is the signature followed by the INI-style
        ' licence body, and the raw Base64 text is kept because it is sent on to the web service.
        Dim fullLicense As String = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(brokenLicense))
        ' The first 172 characters are taken as the Base64 signature, which is the length Base64
        ' gives for a 128-byte value (43 groups of 4 characters, with padding). Everything after
        ' them is the signed body.
        Dim licenseToTest As String = fullLicense.Substring(172)
        Dim sig As String = fullLicense.Substring(0, 172)

        ' Verify the digital signature
        Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider()
            rsa.FromXmlString(LICENSEPUBLICKEY)
            Using SHA1 As New System.Security.Cryptography.SHA1CryptoServiceProvider()
                ' The body is hashed with SHA1 and checked against the signature with the embedded
                ' public key. No field is read until this passes, which is why the exception
                ' carries no unique id.
                If Not rsa.VerifyData(System.Text.Encoding.UTF8.GetBytes(licenseToTest), SHA1, System.Convert.FromBase64String(sig)) Then
                    Throw New LicensingException("The license is corrupt.", String.Empty)
                End If
            End Using

            Using mems As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(licenseToTest))
                mems.Position = 0
                ' An empty string is returned when the key is missing. That empty value is still
                ' passed to CheckUniqueId.
                Dim uid As String = IniFile.GetIniSettingW(mems, "license", "UniqueId", "")

                LicenseUniqueId = uid

                ' The caller decides whether this unique id is acceptable. A null or empty service
                ' key stops loading with False before any licence field is read.
                Dim svcKey As String = CheckUniqueId(uid)
                If String.IsNullOrEmpty(svcKey) Then Return False

                ' Check license with web service
                Dim webService As New SoloLicenseWebApi.SoloLicense

                ' Only a LicensingException stops loading here. Network failures and any other
                ' errors are logged as warnings, and the fields are then read from the local
                ' licence as usual.
                Try
                    Log.General.WriteLine("Checking license via web service @ {0}", webService.Url)
                    ' 15000 ms, that is 15 seconds.
                    webService.Timeout = 15000
                    Dim newVersion As String = Nothing
                    ' Sends the unique id, service key, raw licence and running version.
                    ' newVersion is filled by the service when it reports a release version.
                    If (Not webService.CheckLicense_20(uid, svcKey, brokenLicense, My.Application.Info.Version.ToString(), newVersion)) Then

                        ' if webservice reports that license is invalid then delete the file
                        IO.File.Delete(Globals.LicenseFile)
                        Throw New LicensingException(My.Resources.LicenseReRequest, uid)
                    End If
                    If Not String.IsNullOrEmpty(newVersion) Then
                        Try
                            ReleaseVersion = New Version(newVersion)
                            UpdateAvailable = ReleaseVersion > My.Application.Info.Version
                        Catch ex As Exception
                            ' release version number was not a valid version number, ignore it
                        End Try
                    End If

                    Log.General.WriteLine("License checked")
                Catch ex As LicensingException
                    '  if this excpetioon is thrown then we need to stop loading
                    Throw
                Catch ex As Net.WebException
                    ' If web service cannot be connected to then bypass and continue loading
                    Log.General.WriteWarning("{0} - {1}", My.Resources.LicenseCheckFail, ex.ToString)
                Catch ex As Exception
                    ' If web service cannot be connected to then bypass and continue loading
                    Log.General.WriteWarning("{0} - {1}", My.Resources.LicenseCheckFail, ex.ToString)
                End Try

                ' Changed to Name for Solo and XScreen
                mems.Position = 0
                Name = IniFile.GetIniSettingW(mems, "license", "Name", "")
                Log.General.WriteLine("XScreen licensed to " & Name)

                mems.Position = 0
                Buddy = (IniFile.GetIniSettingW(mems, "license", "Buddy", "") = "1")
                mems.Position = 0
                ' Missing numeric keys default to "0", so the licence grants nothing for them.
                MaxLines = IniFile.GetIniSettingW(mems, "license", "MaxLines", "0")
                mems.Position = 0
                MaxDevices = IniFile.GetIniSettingW(mems, "license", "MaxDevices", "0")
                mems.Position = 0
                MaxMOH = IniFile.GetIniSettingW(mems, "license", "MaxMOH", "0")
                mems.Position = 0
                Expires = IniFile.GetIniSettingW(mems, "license", "Expires", "")
                mems.Position = 0
                HD = (IniFile.GetIniSettingW(mems, "license", "HD", "0") = "1")
                mems.Position = 0
                Lite = (IniFile.GetIniSettingW(mems, "license", "Lite", "0") = "1")

                ' Records the Lite value from the licence itself in the settings file. The expiry
                ' and override changes below happen after this and are not saved.
                IniFile.SaveIniSetting(Globals.SettingsInifile, "licensing", "isLite", Licensing.Lite.ToString)

                mems.Position = 0
                ' Defaults to "0" when the key is missing, and the result must equal
                ' applicationType or loading stops.
                Type = IniFile.GetIniSettingW(mems, "license", "Type", "0")
                If Type <> applicationType Then
                    Throw New LicensingException(My.Resources.LicensingWrongType, uid)
                End If
                ' An expired licence downgrades to Lite under the XScreen flavour and is fatal
                ' under any other flavour.
                If Expires < Now Then
                    If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                        Log.General.WriteWarning("System loaded in Lite mode because of licence expiry")
                        Lite = True
                    Else
                        Throw New LicensingException(My.Resources.LicensingExpired, uid)
                    End If
                ElseIf (Expires - Now) < TimeSpan.FromDays(7) AndAlso Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.SoloFlavour Then
                    ' Shown only under the Solo flavour, when fewer than seven days remain, during
                    ' each load.
                    BBMessageBox.Show(String.Format(My.Resources.LicensingExpireWarning, Expires.ToShortDateString), _
                                      Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                ' The overrides can only turn Lite on, never off. The command line is checked
                ' first, then the settings key; the settings key is read only when the command
                ' line gave no /LITE.
                If Not Lite Then
                    ' If application has been called from command-line with $/LITE$ tag then override license to Lite
                    For Each CmdLineArg As String In System.Environment.GetCommandLineArgs
                        ' Case-insensitive, so "/lite" also matches.
                        If CmdLineArg.ToUpperInvariant = "/LITE" Then
                            Lite = True
                            Exit For
                        End If
                    Next

                    If Not Lite Then
                        Dim cfgLite As Integer = IniFile.GetIniSetting(Globals.SettingsInifile, "license", "lite", 0)
                        Lite = (cfgLite <> 0)
                    End If

                    If Lite Then
                        Log.General.WriteWarning("System loaded in Lite mode because of override")
                    End If
                End If

                If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                    ' Update the splash screen logging information on the license status
                    SplashScreen.SetLicenseText(String.Format("Licensed to {0}", Name))
                    SplashScreen.SetBackgroundImage(Globals.SplashBackground)
                    ' Lite under XScreen caps lines, so a licence with MaxLines 30 runs with 12.
                    If Lite AndAlso MaxLines > 12 Then MaxLines = 12
                End If

                ' number of buddies allowed
                BuddiesAllowed = IniFile.GetIniSettingW(mems, "license", "buddies", "-1")
                ' When there is no buddies key, the count is found by probing sections buddy1,
                ' buddy2 and so on until MaxDevices is missing. For example, if buddy1 and buddy2
                ' have it and buddy3 does not, the loop ends at lp = 3 with BuddiesAllowed = 2.
                If BuddiesAllowed = -1 Then
                    BuddiesAllowed = 0
                    Dim lp As Integer = 0
                    Do
                        lp += 1
                        mems.Position = 0
                        Dim lcnbuddy As Integer = IniFile.GetIniSettingW(mems, String.Format("buddy{0}", lp), "MaxDevices", "-1")
                        If lcnbuddy < 0 Then Exit Do
                        BuddiesAllowed = lp
                    Loop
                End If
            End Using
        End Using
        Return True
    End Function

    ' Verifies license signature with public key
    Private Shared Function VerifyLicenseSignature(ByVal license As String, ByVal signature As String, ByVal publicKeyXml As String) As Boolean
        ' Performs the same SHA1 and RSA check that LoadLicense does inline, but with the key
        ' passed in.
        Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider()
            rsa.FromXmlString(publicKeyXml)
            Using SHA1 As New System.Security.Cryptography.SHA1CryptoServiceProvider()
                Return rsa.VerifyData(System.Text.Encoding.UTF8.GetBytes(license), SHA1, System.Convert.FromBase64String(signature))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns True whenever the service reported a newer release, whether or not the prompt is
    ''' shown, and hides the splash screen first so the dialog is visible.
    ''' </summary>
    Public Shared Function CheckForUpdate() As Boolean
        If UpdateAvailable Then
            SplashScreen.HideSplash()
            Dim ignoreVersion As String = IniFile.GetIniSetting(Globals.SettingsInifile, Globals.SettingsKey, "ignoreUpdate", "")
            ' "ALWAYS" (in any case) silences every update prompt. A stored version string
            ' silences the prompt only for that exact release.
            If ignoreVersion.ToUpper <> "ALWAYS" Then
                If ignoreVersion <> ReleaseVersion.ToString Then
                    Try
                        Dim msg As String = My.Resources.SoloNewVersionAvailable.Replace("Solo", Globals.ApplicationTitle).ToString()
                        ' Yes opens the update site and exits; No asks again next start; Cancel or
                        ' closing the box stores this version so it is not offered again.
                        Select Case BBMessageBox.Show(String.Format(msg, ReleaseVersion), Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            Case DialogResult.Yes : Globals.OpenUpdateWebsite(True) : Application.Exit()
                            Case DialogResult.No ' do nothing
                            Case Else
                                IniFile.SaveIniSetting(Globals.SettingsInifile, Globals.SettingsKey, "ignoreUpdate", ReleaseVersion.ToString)
                        End Select
                    Catch ex As Exception
                        Log.General.WriteError(ex.ToString)
                    End Try
                End If
            End If
            Return True
        End If
        Return False
    End Function

    Public Shared Function AboutToExpire() As Boolean
        If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
            If Not Lite AndAlso Expires > System.DateTime.Now Then
                ' Only an XScreen licence that is not Lite and has not yet expired is considered.
                ' For example, an expiry 20 days away is inside the one-month window and gets the
                ' prompt.
                If System.DateTime.Now.AddMonths(1) > Expires Then
                    Dim ignoreVersion As String = IniFile.GetIniSetting(Globals.SettingsInifile, Globals.SettingsKey, "ignoreExpiry", "")
                    If ignoreVersion.ToUpper <> "ALWAYS" Then
                        ' Compares against the expiry date stored by a previous Cancel, so
                        ' renewing to a new date brings the prompt back.
                        If ignoreVersion <> Expires.ToString Then
                            Try
                                Select Case BBMessageBox.Show(String.Format(My.Resources.XScreenLisenceExpiryWarning, Expires.ToShortDateString), Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                                    Case DialogResult.Yes : Globals.OpenUpgradeWebPage()
                                    Case DialogResult.No ' do nothing
                                    Case Else
                                        IniFile.SaveIniSetting(Globals.SettingsInifile, Globals.SettingsKey, "ignoreExpiry", Expires.ToString)
                                End Select
                            Catch ex As Exception
                                Log.General.WriteError(ex.ToString)
                            End Try
                        End If
                    End If
                    ' True means the licence is inside the warning window, even when the prompt
                    ' was suppressed.
                    Return True
                End If
            End If
        End If
        Return False
    End Function
End Class

''' <summary>
''' Carries the unique id of the licence alongside the message for whoever catches it.
''' </summary>
Public Class LicensingProviderNotMatchException
    Inherits System.Exception

    Public ReadOnly UniqueId As String
    Public Sub New(ByVal message As String, ByVal uniqueId As String)
        MyBase.New(message)
        Me.UniqueId = uniqueId
    End Sub
End Class

''' <summary>
''' Thrown by LoadLicense to stop loading. UniqueId is empty when the signature failed, because the
''' id had not been read yet.
''' </summary>
Public Class LicensingException
    Inherits System.Exception

    Public ReadOnly UniqueId As String
    Public Sub New(ByVal message As String, ByVal uniqueId As String)
        MyBase.New(message)
        Me.UniqueId = uniqueId
    End Sub
End Class
