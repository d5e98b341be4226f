' Maps phone numbers to place names using the Locations table, which stores area code prefixes
' with a location and a country. Regional dialing settings are read once from the settings ini
' file into shared fields, and the number helpers use them to turn a dialed number into national
' or country-code-first form. GetLocation chains GetInternationalNumber into
' GetInternationalLocation to find the longest stored prefix. ImportLocations refreshes the table
' from a tab-separated locations.bin file when that file's version line is newer than the version
' row in the table. The load runs on a thread pool thread while the calling thread reports
' progress on the splash screen.
#Region " Imports "

Imports System.IO
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Text.RegularExpressions

Imports VelroTo.Common
Imports VelroTo.Common.Settings

#End Region

Namespace Data

''' <summary>
''' Holds only Shared members, and the private constructor blocks instances.
''' </summary>
Public NotInheritable Class Locations

	''' <summary>
	''' Regional dialing settings, each read once from the regional section of the settings ini
	''' file. The last argument is the default used when a key is absent.
	''' </summary>
	Public Shared ReadOnly InternationalCode As String = IniFile.GetIniSetting(Globals.SettingsInifile, "regional", "InternationalCode", "00")
	Public Shared ReadOnly CountryCode As String = IniFile.GetIniSetting(Globals.SettingsInifile, "regional", "CountryCode", "")
	Public Shared ReadOnly AreaCode As String = IniFile.GetIniSetting(Globals.SettingsInifile, "regional", "AreaCode", "")
	Public Shared ReadOnly LongDistanceCode As String = IniFile.GetIniSetting(Globals.SettingsInifile, "regional", "LongDistanceCode", "0")
	''' <summary>
	''' GetLocation does not look up numbers shorter than this.
	''' </summary>
	Public Shared ReadOnly MinimumLookupLength As Integer = IniFile.GetIniSetting(Globals.SettingsInifile, "regional", "MinimumLookupLength", 6)
	''' <summary>
	''' Shared initializers run in declaration order, so this field must stay below the three
	''' settings it is built from. With CountryCode "44", LongDistanceCode "0" and AreaCode "020",
	''' it becomes "4420".
	''' </summary>
	Public Shared ReadOnly InternationalAreaCode As String = GetInternationalAreaCode(CountryCode, LongDistanceCode, AreaCode)

	Private Sub New()
	End Sub

	Public Shared Function GetAll() As DataTable
		Return GetTop(-1)
	End Function

	''' <summary>
	''' Builds the row limit into the SQL text exactly as Directory.GetTop does. A value of zero or
	''' below returns the whole table.
	''' </summary>
	Public Shared Function GetTop(ByVal top As Long) As DataTable
		Dim sql As String = "SELECT {0} * FROM Locations"
		Dim result As DataTable

		Dim topString As String = ""
		If top > 0 Then
			topString = "TOP " & top.ToString
		End If

		sql = sql.Replace("{0}", topString)

		Using command As New KiteCommandProvider(sql)
			result = CoreDataProvider.Instance.GetDataTable(command.Instance)
		End Using

		Return result
	End Function

	''' <summary>
	''' State shared between ImportLocations and the worker thread. counter and total are read and
	''' written only under SyncLock on this object. completeEvent is signalled when the worker
	''' finishes, whether or not it succeeded.
	''' </summary>
	Private Class ImportProgress
		Public completeEvent As New ManualResetEvent(False)
		Public counter As Integer
		Public total As Integer
	End Class

	''' <summary>
	''' Runs on the calling thread and blocks it until any import it starts has finished.
	''' </summary>
	Public Shared Sub ImportLocations()
		SplashScreen.SetProgress(My.Resources.SplashCheckingAreaCodes)
		Try
			Dim locationsInputFile As New FileInfo(Path.Combine(Log.CommonApplicationData, "locations.bin"))
			' Without the file there is nothing to import, and the table is left as it is.
			If locationsInputFile.Exists Then
				Dim currVersion As Version = Nothing
				Dim newVersion As Version = Nothing

				' The table stores its own version as a row whose AreaCode is "VERSION" and whose
				' Location holds the version string. That row comes from the import itself, which
				' inserts the file's VERSION line like any other line.
				Using command As New KiteCommandProvider("SELECT Location FROM Locations WHERE AreaCode=@Number")
					command.AddParameter("@Number", "VERSION")
					Dim obj As Object = CoreDataProvider.Instance.ExecuteScalar(command.Instance)
					If Not (obj Is Nothing OrElse IsDBNull(obj)) Then
						' An unreadable version string is logged and treated as no version, which
						' forces a full import.
						Try
							currVersion = New Version(CStr(obj))
						Catch ex As Exception
							Log.General.WriteWarning("Unable to read locations version from database")
						End Try
					End If
				End Using

				' The file is scanned for its version line only when the table already has a
				' version to compare against.
				If Not currVersion Is Nothing Then
					Using inputReader As New StreamReader(locationsInputFile.FullName)
						Dim line As String = inputReader.ReadLine
						While Not line Is Nothing
							Dim columns() As String = line.Split(CChar(vbTab))
							If columns(0) = "VERSION" Then
								newVersion = New Version(columns(1))
								Exit While
							End If

							line = inputReader.ReadLine
						End While
						inputReader.Close()
					End Using
				End If

				If currVersion Is Nothing OrElse currVersion < newVersion Then
					SplashScreen.SetProgress(My.Resources.SplashAreaCodes)

					Dim progress As New ImportProgress
					' The load runs on a thread pool thread so this thread can keep updating the
					' splash screen.
					ThreadPool.QueueUserWorkItem(AddressOf ImportAreaCodes, progress)

					' Wakes every 100 ms until the worker signals completion. Once total is known,
					' it shows the share done; for example, counter 250 of total 1000 formats
					' through {1:P0} as 25 percent. Until the worker has counted the lines, total
					' is zero and the percentage is skipped.
					While Not progress.completeEvent.WaitOne(100)
						SyncLock progress
							If progress.total > 0 Then
								SplashScreen.SetProgress(String.Format("{0} - {1:P0}", My.Resources.SplashAreaCodes, progress.counter / progress.total))
							End If
						End SyncLock
					End While
				Else
					locationsInputFile.Delete()
				End If
			End If
		Catch ex As Exception
			' Any failure in this method, including during the version check, is logged, and the
			' method then returns normally.
			Log.General.WriteError("Importing area codes - {0}", ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Worker for ImportLocations. It clears the table, counts the file's lines for progress, then
	''' inserts one row per line.
	''' </summary>
	Private Shared Sub ImportAreaCodes(ByVal state As Object)
		Dim progress As ImportProgress = CType(state, ImportProgress)

		Try
			Dim locationsInputFile As New FileInfo(Path.Combine(Log.CommonApplicationData, "locations.bin"))

			' The OleDb branch clears the table with DELETE * syntax, and the SQL Server branch
			' uses TRUNCATE TABLE.
			If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
				Using command As New KiteCommandProvider("DELETE * FROM Locations;")
					CoreDataProvider.Instance.Execute(command.Instance)
				End Using
			Else
				Using command As New KiteCommandProvider("TRUNCATE TABLE Locations;")
					CoreDataProvider.Instance.Execute(command.Instance)
				End Using
			End If

			' This first full pass only counts lines, so progress has a total before any insert
			' happens.
			Dim total As Integer
			Using inputReader As New StreamReader(locationsInputFile.FullName)
				Dim line As String = inputReader.ReadLine
				While Not line Is Nothing
					total += 1
					line = inputReader.ReadLine
				End While
				inputReader.Close()
			End Using

			SyncLock progress
				progress.total = total
			End SyncLock

			Using inputStream As New StreamReader(locationsInputFile.FullName)
				Do Until inputStream.EndOfStream
					' Each line must have at least three tab-separated columns: area code,
					' location and country. A shorter line raises an index error that ends the
					' import through the Catch below. The rows inserted so far stay in the table,
					' and the file stays in place.
					Dim columns() As String = inputStream.ReadLine.Split(CChar(vbTab))

					Using command As New KiteCommandProvider("INSERT INTO Locations(areacode,location,country) VALUES(@areacode,@location,@country)")
						command.AddParameter("@areacode", columns(0))
						command.AddParameter("@location", columns(1))
						' An empty country is stored as DBNull. Because IIf returns Object, this
						' call goes through the Object overload of AddParameter.
						command.AddParameter("@country", IIf(String.IsNullOrEmpty(columns(2)), DBNull.Value, columns(2)))
						CoreDataProvider.Instance.Execute(command.Instance)
					End Using

					SyncLock progress
						progress.counter += 1
					End SyncLock
				Loop
				inputStream.Close()
			End Using

			' Reached only after every line is inserted, so a failed import leaves the file in
			' place.
			locationsInputFile.Delete()

		Catch ex As Exception
			Log.General.WriteError("ImportAreaCodes - {0}", ex.ToString)
		Finally
			' Set in Finally so the waiting loop in ImportLocations always ends, even when the
			' worker throws.
			progress.completeEvent.Set()
		End Try
	End Sub

	''' <summary>
	''' Strips the long-distance prefix from a local area code and puts the country code in front.
	''' An area code that does not start with the prefix is used whole; for example, country "44"
	''' with area "20" gives "4420".
	''' </summary>
	Public Shared Function GetInternationalAreaCode(ByVal countryCode As String, ByVal longDistanceCode As String, ByVal areaCode As String) As String
		If areaCode.StartsWith(longDistanceCode) Then
			Return countryCode & areaCode.Substring(longDistanceCode.Length)
		Else
			Return countryCode & areaCode
		End If
	End Function

	''' <summary>
	''' Overload that fills in the shared regional settings.
	''' </summary>
	Public Shared Function GetInternationalNumber(ByVal number As String) As String
		Return GetInternationalNumber(number, CountryCode, InternationalCode, LongDistanceCode, InternationalAreaCode)
	End Function

	Public Shared Function GetFullNumber(ByVal number As String) As String
		Return GetFullNumber(number, InternationalCode, CountryCode, LongDistanceCode, AreaCode)
	End Function

	''' <summary>
	''' Any number starting with 0 is replaced as a whole by "??", because the pattern matches to
	''' the end of the string. Other numbers come back unchanged.
	''' </summary>
	Public Shared Function GetFullNumberRegEx(ByVal number As String) As String
		Dim result As String

		Dim regex As New Regex("^0.*")
		Dim match As Match = regex.Match(number)

		If match.Success Then
			result = regex.Replace(number, "??")
			Return result
		End If
		Return number
	End Function

	''' <summary>
	''' Expands a dialed number to include its area code. Numbers that already carry the
	''' international or long-distance prefix are left untouched.
	''' </summary>
	Public Shared Function GetFullNumber(ByVal number As String, _
	ByVal InternationalCode As String, ByVal CountryCode As String, _
	ByVal LongDistanceCode As String, ByVal AreaCode As String) As String

		' Empty input and the "Unavailable" marker both come back as "Unavailable".
		If String.IsNullOrEmpty(number) Or number = "Unavailable" Then
			Return "Unavailable"
		End If

		If number.StartsWith(InternationalCode) Then
			Return number
		End If

		If Not String.IsNullOrEmpty(LongDistanceCode) AndAlso number.StartsWith(LongDistanceCode) Then
			Return number
		End If

		Select Case CountryCode
			' For country code 1, anything under ten characters gets the area code in front. For
			' example, area "555" with "1234567" gives "5551234567".
			Case "1"
				If number.Length < 10 Then
					Return AreaCode & number
				Else
					Return number
				End If
			' For 44, these numbers are returned as dialed: numbers starting with 118, numbers of
			' four characters or fewer, five-character numbers starting with 1, and numbers
			' starting with 0. All others get the area code in front.
			Case "44"
				If number.StartsWith("118") Then
					Return number
				ElseIf number.Length <= 4 Then
					Return number
				ElseIf number.Length <= 5 AndAlso number.StartsWith("1") Then
					Return number
				ElseIf number.StartsWith("0") Then
					Return number
				Else
					Return AreaCode & number
				End If
			' Country code 61 follows the same rule as every other country: numbers under six
			' characters are returned as dialed, and longer ones get the area code in front.
			Case "61"
				If number.Length < 6 Then
					Return number
				Else
					Return AreaCode & number
				End If
			Case Else
				If number.Length < 6 Then
					Return number
				Else
					Return AreaCode & number
				End If
		End Select
	End Function

	''' <summary>
	''' Converts a dialed number to country-code-first form without the international prefix. This
	''' is the form passed to GetInternationalLocation for prefix matching.
	''' </summary>
	Public Shared Function GetInternationalNumber(ByVal number As String, ByVal CountryCode As String, ByVal InternationalCode As String, ByVal LongDistanceCode As String, ByVal InternationalAreaCode As String) As String
		' With international code "00", "0033123456" becomes "33123456".
		If number.StartsWith(InternationalCode) Then
			Return number.Substring(InternationalCode.Length)
		End If

		' With country "44" and long-distance code "0", "02071234567" becomes "442071234567".
		If Not String.IsNullOrEmpty(LongDistanceCode) AndAlso number.StartsWith(LongDistanceCode) Then
			Return String.Format("{0}{1}", CountryCode, number.Substring(LongDistanceCode.Length))
		End If

		Select Case CountryCode
			Case "44"
				If number.StartsWith("118") Then
					Return String.Format("{0}{1}", CountryCode, number)
				End If
		End Select

		' Numbers under six characters get only the country code in front.
		If number.Length < 6 Then
			Return String.Format("{0}{1}", CountryCode, number)
		End If

		' Any other number is treated as local and gets InternationalAreaCode in front. For
		' example, "4420" with "7123456" gives "44207123456".
		If number.StartsWith(LongDistanceCode) OrElse number.StartsWith(AreaCode) Then
			Return String.Format("{0}{1}", CountryCode, number)
		Else
			' assume local
			Return String.Format("{0}{1}", InternationalAreaCode, number)
		End If
	End Function

	''' <summary>
	''' Finds one Locations row by name rather than by number. With a country name, it matches
	''' Country against the upper-cased name or code and requires Location to contain the city.
	''' Otherwise it requires Location to contain the region, or the city when no region is given.
	''' Both sides are upper-cased, so the comparisons ignore case.
	''' </summary>
	Public Shared Function LookupLocationInformation(ByVal countryName As String, ByVal countryCode As String, ByVal regionName As String, ByVal cityName As String) As DataRow
		If Globals.IsBuddy Then
			Return CoreDataProvider.CoreClientDataConnection.CoreClientData.LookupLocationInformation(countryName, countryCode, regionName, cityName)
		Else
			Dim result As DataRow
			If Not String.IsNullOrEmpty(countryName) Then
				Using command As New KiteCommandProvider("SELECT TOP 1 AreaCode, Country, Location FROM Locations WHERE UCASE(Country) IN (@countryName, @countryCode) AND UCASE(Location) LIKE @location")
					command.AddParameter("@countryName", countryName.Trim().ToUpper)
					command.AddParameter("@countryCode", countryCode.Trim().ToUpper)
					command.AddParameter("@location", "%" & cityName.ToUpper & "%")
					result = CoreDataProvider.Instance.GetDataRow(command.Instance)
				End Using
			ElseIf Not String.IsNullOrEmpty(regionName) Then
				Using command As New KiteCommandProvider("SELECT TOP 1 AreaCode, Country, Location FROM Locations WHERE UCASE(Location) LIKE @location")
					command.AddParameter("@location", "%" & regionName.ToUpper & "%")
					result = CoreDataProvider.Instance.GetDataRow(command.Instance)
				End Using
			Else
				Using command As New KiteCommandProvider("SELECT TOP 1 AreaCode, Country, Location FROM Locations WHERE UCASE(Location) LIKE @location")
					command.AddParameter("@location", "%" & cityName.ToUpper & "%")
					result = CoreDataProvider.Instance.GetDataRow(command.Instance)
				End Using
			End If
			Return result
		End If
	End Function

	''' <summary>
	''' Returns an empty string for numbers shorter than MinimumLookupLength. The country is added
	''' to the result only when the number was dialed with the international prefix.
	''' </summary>
	Public Shared Function GetLocation(ByVal number As String) As String
		If String.IsNullOrEmpty(number) OrElse number.Length < MinimumLookupLength Then
			Return ""
		Else
			Dim internationalNumber As String = GetInternationalNumber(number)
			Return GetInternationalLocation(internationalNumber, number.StartsWith(InternationalCode))
		End If
	End Function

	''' <summary>
	''' Finds the longest stored area code that prefixes the number and returns its location. When
	''' international is set and the row has a country, ", country" is appended.
	''' </summary>
	Public Shared Function GetInternationalLocation(ByVal internationalNumber As String, ByVal international As Boolean) As String
		If Globals.IsBuddy Then
			Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetInternationalLocation(internationalNumber, international)
		Else
			Dim command As KiteCommandProvider
			Dim result As DataRow = Nothing
			Try
			If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
				' The union tries every prefix from one to eleven characters long. Sorting
				' AreaCode descending puts the longest match first, because a code sorts after
				' every shorter prefix of itself. For example, "44207123456" matching both "44"
				' and "4420" yields "4420" in row 0.
				command = New KiteCommandProvider("SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 11) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 10) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 9) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 8) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 7) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 6) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 5) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 4) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 3) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 2) " & _
				 "UNION SELECT AreaCode, Location, Country FROM Locations WHERE AreaCode = LEFT(@number, 1) ORDER BY AreaCode DESC")

				command.AddParameter("@number", internationalNumber)

				Dim dt As DataTable = CoreDataProvider.Instance.GetDataTable(command.Instance)
				If dt.Rows.Count <> 0 Then
					result = CoreDataProvider.Instance.GetDataTable(command.Instance).Rows(0)
				End If
			Else
				' On SQL Server the lookup goes to the stored procedure spLookupLocation, called
				' with the number as its only parameter, and the first row it returns is used.
				command = New KiteCommandProvider("spLookupLocation")
				command.AddParameter("@number", internationalNumber)
				command.CommandType = CommandType.StoredProcedure

				result = CoreDataProvider.Instance.GetDataRow(command.Instance)
			End If
			Finally
				' The command is created inside the Try, so it is disposed here by hand rather
				' than by a Using block.
				If command IsNot Nothing Then command.Dispose()
			End Try

			' When no prefix matches, the result is an empty string, the same as GetLocation
			' returns for a too-short number.
			If result Is Nothing Then
				Return ""
			End If

			If (international AndAlso Not IsDBNull(result("country"))) Then
				Return String.Format("{0}, {1}", result("location"), result("country"))
			Else
				Return CStr(result("location"))
			End If
		End If
	End Function
End Class

End Namespace
