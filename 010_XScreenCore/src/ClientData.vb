''' <summary>
''' The master's data service for buddies, published by RemotingServerData as the singleton
''' "ClientData". Each member runs the matching local Data method on the master's database (the
''' master is never a buddy, so those methods take their local branch).
''' </summary>
Public Class ClientData
    Inherits MarshalByRefObject
    Implements IClientData

    Public Function GetAllAlerts() As DataTable Implements IClientData.GetAllAlerts
        Return Data.Alert.GetAll()
    End Function

    Public Function TotalAlertEntries() As Integer Implements IClientData.TotalAlertEntries
        Return Data.Alert.GetAll().Rows.Count
    End Function

    Public Sub UpdateAlertLevel(ByVal number As String, ByVal alertLevel As PhonecallRecord.AlertType) Implements IClientData.UpdateAlertLevel
        Data.Alert.UpdateAlertLevel(number, alertLevel)
    End Sub

    Public Function CreateCallRecord(ByVal startTime As Date, ByVal number As String, ByVal inbound As Boolean, ByVal name As String, ByVal location As String, ByVal point As String, ByVal category As String, ByVal postalAddress As String, ByVal soloGroup As String, ByVal lineGroup As String, ByVal gender As Byte, ByVal age As Byte, ByVal rating As Byte) As Guid Implements IClientData.CreateCallRecord
        Return Data.Call.CreateCallRecord(startTime, number, inbound, name, location, point, category, postalAddress, soloGroup, lineGroup, gender, age, rating)
    End Function

    Public Function CompleteCallRecord(ByVal callGuid As Guid, ByVal callLength As TimeSpan) As Guid Implements IClientData.CompleteCallRecord
        Return Data.Call.CompleteCallRecord(callGuid, callLength)
    End Function

    Public Function LookupPreviousCallDataRemote(ByVal number As String) As DataTable Implements IClientData.LookupPreviousCallDataRemote
        Return Data.Call.LookupPreviousCallDataAsDT(number)
    End Function

    Public Function GetCallRecordRemote(ByVal callGuid As Guid) As DataTable Implements IClientData.GetCallRecordRemote
        Return Data.Call.GetCallRecord(callGuid)
    End Function

    Public Function GetCallLog(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String) As DataTable Implements IClientData.GetCallLog
        Return Data.Call.GetCallLog(startTime, endTime, soloGroup)
    End Function

    Public Function PurgeLog(ByVal beforeTime As Date, ByVal soloGroup As String) As Integer Implements IClientData.PurgeLog
        Return Data.Call.PurgeLog(beforeTime, soloGroup)
    End Function

    Public Sub FixCallLogLengths(ByVal soloGroup As String) Implements IClientData.FixCallLogLengths
        Data.Call.FixCallLogLengths(soloGroup)
    End Sub

    Public Function GetCallsByNumber(ByVal number As String, ByVal soloGroup As String) As DataTable Implements IClientData.GetCallsByNumber
        Return Data.Call.GetCallsByNumber(number, soloGroup)
    End Function

    Public Function GetCallsByName(ByVal name As String, ByVal soloGroup As String) As DataTable Implements IClientData.GetCallsByName
        Return Data.Call.GetCallsByName(name, soloGroup)
    End Function

    Public Function GetCallLogFilterByNumber(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable Implements IClientData.GetCallLogFilterByNumber
        Return Data.Call.GetCallLogFilterByNumber(startTime, endTime, soloGroup, filterText)
    End Function

    Public Function GetCallLogFilterByPoint(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable Implements IClientData.GetCallLogFilterByPoint
        Return Data.Call.GetCallLogFilterByPoint(startTime, endTime, soloGroup, filterText)
    End Function

    Public Function GetCallLogFilterByName(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable Implements IClientData.GetCallLogFilterByName
        Return Data.Call.GetCallLogFilterByName(startTime, endTime, soloGroup, filterText)
    End Function

    Public Function GetCallLogFilterByLocation(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable Implements IClientData.GetCallLogFilterByLocation
        Return Data.Call.GetCallLogFilterByLocation(startTime, endTime, soloGroup, filterText)
    End Function

    Public Sub CreateRecordingRecord(ByVal recordingGuid As Guid, ByVal recordingTime As Date, ByVal recordingLength As Integer, ByVal bitRate As Integer, ByVal sampleRate As Integer, ByVal channels As Integer) Implements IClientData.CreateRecordingRecord
        Data.Recording.CreateRecordingRecord(recordingGuid, recordingTime, recordingLength, bitRate, sampleRate, channels)
    End Sub

    Public Sub AddCallRecordingLink(ByVal recordingGuid As Guid, ByVal callGuid As Guid) Implements IClientData.AddCallRecordingLink
        Data.Recording.AddCallRecordingLink(recordingGuid, callGuid)
    End Sub

    Public Function GetRecordingGuidsByRecordingTime(ByVal recordingTime As Date) As DataTable Implements IClientData.GetRecordingGuidsByRecordingTime
        Return Data.Recording.GetRecordingGuidsByRecordingTime(recordingTime)
    End Function

    Public Sub DeleteRecordingsByDate(ByVal recordingTime As Date) Implements IClientData.DeleteRecordingsByDate
        Data.Recording.DeleteRecordingsByDate(recordingTime)
    End Sub

    Public Function GetRecordingCalls(ByVal recordingGuid As Guid) As DataTable Implements IClientData.GetRecordingCalls
        Return Data.Recording.GetRecordingCalls(recordingGuid)
    End Function

    Public Function GetDirectory(ByVal directoryGroup As String, ByVal maxRows As Integer) As DataTable Implements IClientData.GetDirectory
        Return Data.Directory.GetDirectory(directoryGroup, maxRows)
    End Function

    Public Function GetDirectoryRecordRemote(ByVal entryGuid As Guid) As DataTable Implements IClientData.GetDirectoryRecordRemote
        Return Data.Directory.GetDirectoryRecordAsDT(entryGuid)
    End Function

    Public Function GetDirectoryRecordRemote(ByVal number As String) As DataTable Implements IClientData.GetDirectoryRecordRemote
        Return Data.Directory.GetDirectoryRecordAsDT(number)
    End Function

    Public Function GetDirectories() As DataTable Implements IClientData.GetDirectories
        Return Data.Directory.GetDirectories()
    End Function

    Public Function CreateDirectoryRecord(ByVal number As String, ByVal name As String, ByVal location As String, ByVal notes As String, ByVal directoryGroup As String) As Guid Implements IClientData.CreateDirectoryRecord
        Return Data.Directory.CreateDirectoryRecord(number, name, location, notes, directoryGroup)
    End Function

    Public Sub UpdateDirectoryRecord(ByVal EntryGuid As Guid, ByVal number As String, ByVal name As String, ByVal location As String, ByVal notes As String, ByVal directoryGroup As String) Implements IClientData.UpdateDirectoryRecord
        Data.Directory.UpdateDirectoryRecord(EntryGuid, number, name, location, notes, directoryGroup)
    End Sub

    Public Sub DeleteDirectoryRecord(ByVal EntryGuid As Guid) Implements IClientData.DeleteDirectoryRecord
        Data.Directory.DeleteDirectoryRecord(EntryGuid)
    End Sub

    Public Function GetInternationalAreaCode(ByVal countryCode As String, ByVal longDistanceCode As String, ByVal areaCode As String) As String Implements IClientData.GetInternationalAreaCode
        Return Data.Locations.GetInternationalAreaCode(countryCode, longDistanceCode, areaCode)
    End Function

    Public Function GetInternationalNumber(ByVal number As String) As String Implements IClientData.GetInternationalNumber
        Return Data.Locations.GetInternationalNumber(number)
    End Function

    Public Function GetFullNumber(ByVal number As String) As String Implements IClientData.GetFullNumber
        Return Data.Locations.GetFullNumber(number)
    End Function

    Public Function GetFullNumberRegEx(ByVal number As String) As String Implements IClientData.GetFullNumberRegEx
        Return Data.Locations.GetFullNumberRegEx(number)
    End Function

    Public Function GetFullNumber(ByVal number As String, ByVal InternationalCode As String, ByVal CountryCode As String, ByVal LongDistanceCode As String, ByVal AreaCode As String) As String Implements IClientData.GetFullNumber
        Return Data.Locations.GetFullNumber(number, InternationalCode, CountryCode, LongDistanceCode, AreaCode)
    End Function

    Public Function GetInternationalNumber(ByVal number As String, ByVal CountryCode As String, ByVal InternationalCode As String, ByVal LongDistanceCode As String, ByVal InternationalAreaCode As String) As String Implements IClientData.GetInternationalNumber
        Return Data.Locations.GetInternationalNumber(number, CountryCode, InternationalCode, LongDistanceCode, InternationalAreaCode)
    End Function

    Public Function GetInternationalLocation(ByVal internationalNumber As String, ByVal international As Boolean) As String Implements IClientData.GetInternationalLocation
        Return Data.Locations.GetInternationalLocation(internationalNumber, international)
    End Function

    Public Function LookupLocationInformation(ByVal countryName As String, ByVal countryCode As String, ByVal regionName As String, ByVal cityName As String) As DataRow Implements IClientData.LookupLocationInformation
        Return Data.Locations.LookupLocationInformation(countryName, countryCode, regionName, cityName)
    End Function

    Public Function GetIniSetting(ByVal pSection As String, ByVal pKey As String, ByVal pDefault As String) As String Implements IClientData.GetIniSetting
        Return VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, pSection, pKey, pDefault)
    End Function

    Public Function IsLite() As Boolean Implements IClientData.IsLite
        Return Licensing.Lite
    End Function

End Class
