' Shows a first-run dialog that guesses the user's dialing country code and local area code, then
' saves them to the settings INI file along with an outbound dial prefix. When the form is shown,
' SetDefaults runs on a worker thread while the UI thread waits up to five seconds. SetDefaults
' fetches the external IP address, then XML geographic data for that address, maps the country to
' a dialing code and looks up an area code through Locations. On success it queues DoUpdates on
' the UI thread to fill the text boxes. ButtonOK saves whatever the boxes hold and aborts the
' worker if it is still referenced.
Imports System.Web.Services
Imports System.Xml
Imports System.Threading
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports XScreen.Core.Data

Public Class DialogFirstTimeLocationSettings
    ''' <summary>
    ''' Worker running SetDefaults. AbortGeoLookup sets it to Nothing, so after a timeout ButtonOK's
    ''' check skips a second abort.
    ''' </summary>
    Private _ThreadSetDefaults As Thread
    ''' <summary>
    ''' Written by the worker thread and polled by the UI thread in SetDefaultsWithTimeout.
    ''' </summary>
    Private _Done As Boolean
    ''' <summary>
    ''' Created by the worker as soon as the XML is parsed, and read on the UI thread by DoUpdates
    ''' and ButtonOK. It can therefore exist even when a later step of the lookup failed.
    ''' </summary>
    Private _GeoDetails As GeoDetails

    ''' <summary>
    ''' Holds the parsed geo lookup fields as raw strings, plus the two dialing codes derived from
    ''' them.
    ''' </summary>
    Private Class GeoDetails
        Public Status As String
        Public CountryCode As String
        Public CountryName As String
        Public RegionCode As String
        Public RegionName As String
        Public City As String
        Public ZipPostalCode As String
        Public Latitude As String
        Public Longitude As String
        Public GmtOffset As String
        Public DstOffset As String
        Public TimezoneName As String
        Public IsDst As String
        Public DialingCountryCode As String
        Public DialingAreaCode As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Gives the prefix for dialing out of the detected country, or an empty string for any
        ''' other country. "GB" is listed with "UK" because SetDefaults renames "GB" to "UK" before
        ''' this is read. For example, CountryCode "GB" becomes "UK" and returns "00", while "FR"
        ''' returns "".
        ''' </summary>
        Public Function InternationalCode() As String
            Select Case CountryCode
                Case "GB", "UK"   '00 is the international code for the UK, 
                    Return "00"
                Case "US"  '011 is the international code for the USA
                    Return "011"
                Case "AU" ' 0011 is the international code for Australia
                    Return "0011"
            End Select

            Return String.Empty
        End Function
    End Class

    ''' <summary>
    ''' Fills the product name into the title and info text through the resource format strings.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Text = String.Format(My.Resources.LocationSettingsFormTitle, Application.ProductName)
        LabelInfo.Text = String.Format(My.Resources.LocationSettingsInfoText, Application.ProductName)

    End Sub

    ''' <summary>
    ''' Blocks the calling thread, polling until SetDefaults sets _Done or timeoutMs milliseconds have passed
    ''' since start, then aborts the lookup thread. The DoUpdates call queued with BeginInvoke can
    ''' only run after this loop ends and the Shown handler returns.
    ''' </summary>
    Private Sub SetDefaultsWithTimeout(ByVal timeoutMs As Integer)
        ' Start time is taken from the wall clock, so the timeout is measured against Now on each
        ' pass.
        Dim start As Date = Now
        _ThreadSetDefaults = New Thread(AddressOf SetDefaults)
        _ThreadSetDefaults.Start()
        ' Polls continuously with no sleep. The worker sets _Done just before it queues DoUpdates.
        While True
            ' _Done becomes True only after a full successful lookup. If the lookup fails or
            ' IsBuddy is set, the loop runs for the full timeout.
            If _Done Then Exit While
            ' For example, with timeoutMs 5000 the worker is aborted once 5000 ms have passed
            ' since start without _Done.
            If (Now - start).TotalMilliseconds >= timeoutMs Then
                Try
                    ' Any exception from the abort is ignored so the loop still exits.
                    AbortGeoLookup()
                Catch
                End Try
                Exit While
            End If
        End While
    End Sub

    Private Sub SetDefaults()
        ' Returns before any lookup. _Done and _GeoDetails keep their values, so the wait lasts
        ' the full timeout and ButtonOK skips the international code.
        If Globals.IsBuddy Then
            Exit Sub
        End If
        _Done = False
        Dim client As New WebClient
        ' The response body from this URL is treated as the IP address text. The INI value
        ' overrides the built-in default.
        Dim address As String = IniFile.GetIniSetting(Globals.SettingsInifile, "regional", "ipLookupUrl", "http://automation.whatismyip.com/n09230945.asp")
        Dim encoding As New UTF8Encoding()
        Try
            Log.General.WriteLine("Looking up external facing IP address from {0}", address)
            ' The downloaded bytes are decoded as UTF-8 and trimmed before use. A blank reply goes
            ' to the warning branch.
            Dim myip As String = encoding.GetString(client.DownloadData(address))
            If myip.Trim() <> String.Empty Then
                ' The geoLookupUrl setting is a format string, and {0} is replaced by the trimmed
                ' IP address.
                address = String.Format(IniFile.GetIniSetting(Globals.SettingsInifile, "regional", "geoLookupUrl", "http://api.ipinfodb.com/v2/ip_query.php?key=YOUR_IPINFODB_API_KEY&ip={0}&timezone"), myip.Trim())
                ' Only the part before the first "?" is logged, so the query string is left out of
                ' the log.
                Log.General.WriteLine("Looking up geographical information for IP address {0} from {1}", myip.Trim(), address.Split("?"c)(0))
                Dim result As String = encoding.GetString(client.DownloadData(address))
                Log.General.WriteLine("Found  geographical info:{0},{1}", Environment.NewLine, result)

                'put geo details into local variable
                Dim node1 As XmlNode
                Dim node2 As XmlNode
                ' Parse failures throw into the Catch below, and the text boxes are left
                ' unchanged.
                Dim doc As New XmlDocument
                doc.LoadXml(result)
                _GeoDetails = New GeoDetails
                ' Only a top-level node named "Response" is read. Child elements with any other
                ' name are ignored, and missing ones leave their fields Nothing.
                For Each node1 In doc.ChildNodes
                    With _GeoDetails
                        If node1.Name = "Response" Then
                            For Each node2 In node1.ChildNodes
                                If node2.Name = "Status" Then .Status = node2.InnerText
                                If node2.Name = "CountryCode" Then .CountryCode = node2.InnerText
                                If node2.Name = "CountryName" Then .CountryName = node2.InnerText
                                If node2.Name = "RegionCode" Then .RegionCode = node2.InnerText
                                If node2.Name = "RegionName" Then .RegionName = node2.InnerText
                                If node2.Name = "City" Then .City = node2.InnerText
                                If node2.Name = "ZipPostalCode" Then .ZipPostalCode = node2.InnerText
                                If node2.Name = "Latitude" Then .Latitude = node2.InnerText
                                If node2.Name = "Longitude" Then .Longitude = node2.InnerText
                                If node2.Name = "GmtOffset" Then .GmtOffset = node2.InnerText
                                If node2.Name = "DstOffset" Then .DstOffset = node2.InnerText
                                If node2.Name = "TimezoneName" Then .TimezoneName = node2.InnerText
                                If node2.Name = "IsDst" Then .IsDst = node2.InnerText
                            Next
                        End If
                    End With
                Next
                ' The table is keyed by country name. For example, CountryName "United Kingdom"
                ' gives DialingCountryCode "44".
                Dim d As Dictionary(Of String, String) = GetCountryCodes()
                If _GeoDetails.CountryName IsNot Nothing AndAlso d.ContainsKey(_GeoDetails.CountryName) Then
                    _GeoDetails.DialingCountryCode = d(_GeoDetails.CountryName)
                End If
                ' Runs only when the name did not match. It tries the raw two-letter country code
                ' as a key in the same table.
                If _GeoDetails.DialingCountryCode Is Nothing Then
                    If _GeoDetails.CountryCode IsNot Nothing AndAlso d.ContainsKey(_GeoDetails.CountryCode) Then
                        _GeoDetails.DialingCountryCode = d(_GeoDetails.CountryCode)
                    End If
                End If
                ' The rename happens after the dialing code lookup, so the location lookups and
                ' InternationalCode see "UK".
                If _GeoDetails.CountryCode = "GB" Then _GeoDetails.CountryCode = "UK"
                Dim row As DataRow = Nothing
                ' Countries other than the US are first matched on name, code, region and city. US
                ' lookups start with the country name left empty.
                If _GeoDetails.CountryCode <> "US" Then
                    'turn out lookups of USA areacodes have a habit of matching register areas.
                    'perhaps the best way is to look up by international code
                    '(as area codes for the rest of the world are similar)
                    row = Locations.LookupLocationInformation(_GeoDetails.CountryName, _
                                                                _GeoDetails.CountryCode, _GeoDetails.RegionName, _
                                                                _GeoDetails.City)
                End If
                ' Fallbacks first drop the country name, then also the city. The last try matches
                ' on country code and region only.
                If row Is Nothing Then
                    row = Locations.LookupLocationInformation(String.Empty, _
                                                                _GeoDetails.CountryCode, _
                                                                _GeoDetails.RegionName, _
                                                                _GeoDetails.City)
                    If row Is Nothing Then
                        'pointless trying to match the City, as we dont have details across most of the world.
                        row = Locations.LookupLocationInformation(String.Empty, _
                                                                    _GeoDetails.CountryCode, _
                                                                    _GeoDetails.RegionName, _
                                                                    String.Empty)
                    End If
                End If
                ' If every lookup returned Nothing, this access throws and lands in the Catch. In
                ' that case _Done stays False and DoUpdates is never queued.
                _GeoDetails.DialingAreaCode = row("AreaCode").ToString
                ' Removes a leading country code from the stored area code. For example, with
                ' DialingCountryCode "44", an AreaCode of "44161" becomes "161". If no dialing
                ' code was found, the area code is kept as it is.
                If _GeoDetails.DialingCountryCode IsNot Nothing AndAlso _GeoDetails.DialingAreaCode.StartsWith(_GeoDetails.DialingCountryCode) Then
                    _GeoDetails.DialingAreaCode = _GeoDetails.DialingAreaCode.Substring(_GeoDetails.DialingCountryCode.Length)
                End If
                ' Every field DoUpdates reads is set before this flag. This lets the waiting loop
                ' exit before the timeout.
                _Done = True
                ' Text boxes must be set on the UI thread, so the update is posted through
                ' BeginInvoke instead of being done here.
                Me.BeginInvoke(New MethodInvoker(AddressOf DoUpdates))
            Else
                Log.General.WriteWarning("Could not retrieve IP for autopopulating first time location settings")
            End If
        Catch ex As Exception
            ' Covers network, XML and lookup failures alike. Only the message is logged, and the
            ' dialog keeps whatever the boxes already hold.
            Log.General.WriteError("Error autopopulating first time location settings - {0}", ex.Message)
        Finally
            ' Runs on every path, including after an early error.
            client.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through BeginInvoke, after SetDefaults has filled both dialing fields.
    ''' </summary>
    Private Sub DoUpdates()
        TextBoxLocalAreaCode.Text = _GeoDetails.DialingAreaCode
        TextBoxCountryCode.Text = _GeoDetails.DialingCountryCode

    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' Saves the current box contents, whether auto-filled or typed by the user. Empty boxes
        ' are saved as they are.
        IniFile.SaveIniSetting(Globals.SettingsInifile, "regional", "CountryCode", TextBoxCountryCode.Text)
        IniFile.SaveIniSetting(Globals.SettingsInifile, "regional", "AreaCode", TextBoxLocalAreaCode.Text)
        IniFile.SaveIniSetting(Globals.SettingsInifile, "xscreen", "outbounddialprefix", TextBoxPrefix.Text)
        ' Set only when the XML was parsed. Otherwise no InternationalCode entry is written.
        If _GeoDetails IsNot Nothing Then

            IniFile.SaveIniSetting(Globals.SettingsInifile, _
                                   "regional", "InternationalCode", _GeoDetails.InternationalCode())

        End If
        ' Stops a lookup still referenced here so it cannot post DoUpdates to the dialog after it
        ' closes.
        If _ThreadSetDefaults IsNot Nothing Then
            AbortGeoLookup()
        End If
        Close()
    End Sub

    ''' <summary>
    ''' Builds a new table on each call, mapping an English country name to its dialing code without
    ''' any prefix. Values repeat (many entries share "1"), but keys must not, because
    ''' Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Private Function GetCountryCodes() As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        d.Add("Afghanistan", "93")
        d.Add("Aland Islands", "358")
        d.Add("Albania", "355")
        d.Add("Algeria", "213")
        d.Add("American Samoa", "1")
        d.Add("Andorra", "376")
        d.Add("Angola", "244")
        d.Add("Anguilla", "1")
        d.Add("Antarctica", "672")
        d.Add("Antigua and Barbuda", "1")
        d.Add("Argentina", "54")
        d.Add("Armenia", "374")
        d.Add("Aruba", "297")
        d.Add("Ascension Island", "247")
        d.Add("Australia", "61")
        d.Add("Austria", "43")
        d.Add("Azerbaijan", "994")
        d.Add("Bahamas", "1")
        d.Add("Bahrain", "973")
        d.Add("Bangladesh", "880")
        d.Add("Barbados", "1")
        d.Add("Belarus", "375")
        d.Add("Belgium", "32")
        d.Add("Belize", "501")
        d.Add("Benin", "229")
        d.Add("Bermuda", "1")
        d.Add("Bhutan", "975")
        d.Add("Bolivia", "591")
        d.Add("Bosnia and Herzegovina", "387")
        d.Add("Botswana", "267")
        d.Add("Brazil", "55")
        d.Add("British Indian Ocean Territory", "246")
        d.Add("Brunei Darussalam", "673")
        d.Add("Burkina Faso", "226")
        d.Add("Burundi", "257")
        d.Add("Côte D'Ivoire", "225")
        d.Add("Cambodia", "855")
        d.Add("Cameroon", "237")
        d.Add("Canada", "1")
        d.Add("Canary Islands", "34")
        d.Add("Cape Verde", "238")
        d.Add("Cayman Islands", "1")
        d.Add("Central African Republic", "236")
        d.Add("Ceuta and Melilla", "34")
        d.Add("Chad", "235")
        d.Add("Chile", "56")
        d.Add("China", "86")
        d.Add("Christmas Island", "61")
        d.Add("Cocos (Keeling) Island", "61")
        d.Add("Colombia", "57")
        d.Add("Comoros", "269")
        d.Add("Congo", "242")
        d.Add("Congo- Democratic Republic of the", "243")
        d.Add("Cook Islands", "682")
        d.Add("Costa Rica", "506")
        d.Add("Croatia", "385")
        d.Add("Cuba", "53")
        d.Add("Cyprus- Republic of", "357")
        d.Add("Cyprus- Turkish Republic of Northern", "90")
        d.Add("Czech Republic", "420")
        d.Add("Denmark", "45")
        d.Add("Djibouti", "253")
        d.Add("Dominica", "1")
        d.Add("Dominican Republic", "1")
        d.Add("Ecuador", "593")
        d.Add("Egypt", "20")
        d.Add("El Salvador", "503")
        d.Add("Equatorial Guinea", "240")
        d.Add("Eritrea", "291")
        d.Add("Estonia", "372")
        d.Add("Ethiopia", "251")
        d.Add("Falkland Islands", "500")
        d.Add("Faroe Islands", "298")
        d.Add("Fiji", "679")
        d.Add("Finland", "358")
        d.Add("France", "33")
        d.Add("French Guiana", "594")
        d.Add("French Polynesia", "689")
        d.Add("French Southern and Antarctic Lands", "262")
        d.Add("Gabon", "241")
        d.Add("Gambia", "220")
        d.Add("Georgia", "995")
        d.Add("Germany", "49")
        d.Add("Ghana", "233")
        d.Add("Gibraltar", "350")
        d.Add("Greece", "30")
        d.Add("Greenland", "299")
        d.Add("Grenada", "1")
        d.Add("Guadeloupe", "590")
        d.Add("Guam", "1")
        d.Add("Guatemala", "502")
        d.Add("Guernsey", "44")
        d.Add("Guinea", "224")
        d.Add("Guinea-Bissau", "245")
        d.Add("Guyana", "592")
        d.Add("Haiti", "509")
        d.Add("Holy See (Vatican City State)", "39")
        d.Add("Honduras", "504")
        d.Add("Hong Kong", "852")
        d.Add("Hungary", "36")
        d.Add("Iceland", "354")
        d.Add("India", "91")
        d.Add("Indonesia", "62")
        d.Add("Iran", "98")
        d.Add("Iraq", "964")
        d.Add("Ireland", "353")
        d.Add("Isle of Man", "44")
        d.Add("Israel", "972")
        d.Add("Italy", "39")
        d.Add("Jamaica", "1")
        d.Add("Japan", "81")
        d.Add("Jersey", "44")
        d.Add("Jordan", "962")
        d.Add("Kazakhstan", "7")
        d.Add("Kenya", "254")
        d.Add("Kiribati", "686")
        d.Add("Korea- Democratic People's Republic of", "850")
        d.Add("Korea- Republic of", "82")
        d.Add("Kuwait", "965")
        d.Add("Kyrgyz Republic", "996")
        d.Add("Laos", "856")
        d.Add("Latvia", "371")
        d.Add("Lebanon", "961")
        d.Add("Lesotho", "266")
        d.Add("Liberia", "231")
        d.Add("Libya", "218")
        d.Add("Liechtenstein", "423")
        d.Add("Lithuania", "370")
        d.Add("Luxembourg", "352")
        d.Add("Macao", "853")
        d.Add("Macedonia", "389")
        d.Add("Madagascar", "261")
        d.Add("Malawi", "265")
        d.Add("Malaysia", "60")
        d.Add("Maldives", "960")
        d.Add("Mali", "223")
        d.Add("Malta", "356")
        d.Add("Marshall Islands", "692")
        d.Add("Martinique", "596")
        d.Add("Mauritania", "222")
        d.Add("Mauritius", "230")
        d.Add("Mayotte", "269")
        d.Add("Mexico", "52")
        d.Add("Micronesia", "691")
        d.Add("Moldova", "373")
        d.Add("Monaco", "377")
        d.Add("Mongolia", "976")
        d.Add("Montenegro", "382")
        d.Add("Montserrat", "1")
        d.Add("Morocco", "212")
        d.Add("Mozambique", "258")
        d.Add("Myanmar", "95")
        d.Add("Namibia", "264")
        d.Add("Nauru", "674")
        d.Add("Nepal", "977")
        d.Add("Netherlands", "31")
        d.Add("Netherlands Antilles", "599")
        d.Add("New Caledonia", "687")
        d.Add("New Zealand", "64")
        d.Add("Nicaragua", "505")
        d.Add("Niger", "227")
        d.Add("Nigeria", "234")
        d.Add("Niue", "683")
        d.Add("Norfolk Island", "672")
        d.Add("Northern Mariana Islands", "1")
        d.Add("Norway", "47")
        d.Add("Oman", "968")
        d.Add("Pakistan", "92")
        d.Add("Palau", "680")
        d.Add("Palestine", "970")
        d.Add("Panama", "507")
        d.Add("Papua New Guinea", "675")
        d.Add("Paraguay", "595")
        d.Add("Peru", "51")
        d.Add("Philippines", "63")
        d.Add("Pitcairn", "872")
        d.Add("Poland", "48")
        d.Add("Portugal", "351")
        d.Add("Puerto Rico", "1")
        d.Add("Qatar", "974")
        d.Add("Réunion", "262")
        d.Add("Romania", "40")
        d.Add("Russian Federation", "7")
        d.Add("Rwanda", "250")
        d.Add("São Tome and Principe", "239")
        d.Add("Saint Helena", "290")
        d.Add("Saint Kitts and Nevis", "1")
        d.Add("Saint Lucia", "1")
        d.Add("Saint Pierre and Miquelon", "508")
        d.Add("Saint Vincent and the Grenadines", "1")
        d.Add("Samoa", "685")
        d.Add("San Marino", "378")
        d.Add("Saudi Arabia", "966")
        d.Add("Senegal", "221")
        d.Add("Serbia", "381")
        d.Add("Seychelles", "248")
        d.Add("Sierra Leone", "232")
        d.Add("Singapore", "65")
        d.Add("Slovakia", "421")
        d.Add("Slovenia", "386")
        d.Add("Solomon Islands", "677")
        d.Add("Somalia", "252")
        d.Add("Somaliland", "252")
        d.Add("South Africa", "27")
        d.Add("Spain", "34")
        d.Add("Sri Lanka", "94")
        d.Add("Sudan", "249")
        d.Add("Suriname", "597")
        d.Add("Svalbard and Jan Mayen", "47")
        d.Add("Swaziland", "268")
        d.Add("Sweden", "46")
        d.Add("Switzerland", "41")
        d.Add("Syria", "963")
        d.Add("Taiwan", "886")
        d.Add("Tajikistan", "992")
        d.Add("Tanzania", "255")
        d.Add("Thailand", "66")
        d.Add("Timor-Leste", "670")
        d.Add("Togo", "228")
        d.Add("Tokelau", "690")
        d.Add("Tonga", "676")
        d.Add("Trinidad and Tobago", "1")
        d.Add("Tristan da Cunha", "290")
        d.Add("Tunisia", "216")
        d.Add("Turkey", "90")
        d.Add("Turkmenistan", "993")
        d.Add("Turks and Caicos Islands", "1")
        d.Add("Tuvalu", "688")
        d.Add("Uganda", "256")
        d.Add("Ukraine", "380")
        d.Add("United Arab Emirates", "971")
        d.Add("United Kingdom", "44")
        d.Add("United States", "1")
        d.Add("United States Minor Outlying Islands", "699")
        d.Add("Uruguay", "598")
        d.Add("Uzbekistan", "998")
        d.Add("Vanuatu", "678")
        d.Add("Venezuela", "58")
        d.Add("Viet Nam", "84")
        d.Add("Virgin Islands- British", "1")
        d.Add("Virgin Islands- U.S.", "1")
        d.Add("Wallis and Futuna Islands", "681")
        d.Add("Western Sahara", "212")
        d.Add("Yemen", "967")
        d.Add("Zambia", "260")
        d.Add("Zimbabwe", "263")
        Return d
    End Function

    ''' <summary>
    ''' Runs the lookup with a 5000 ms limit. The UI thread is blocked for that time, and the dialog
    ''' is brought to the front only afterwards.
    ''' </summary>
    Private Sub DialogFirstTimeLocationSettings_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        SetDefaultsWithTimeout(5000)
        Globals.BringToFront(Handle)
    End Sub

    ''' <summary>
    ''' Expects _ThreadSetDefaults to be set, so both callers guard against Nothing, one with a Try
    ''' and one with a check. Clearing the field makes later checks skip the abort.
    ''' </summary>
    Private Sub AbortGeoLookup()
        _ThreadSetDefaults.Abort()
        _ThreadSetDefaults = Nothing
    End Sub

End Class
