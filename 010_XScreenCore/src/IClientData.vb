' Declares the data operations the client needs from a store: alerts, call records and the call
' log, recordings linked to calls, directory entries, phone number formatting, location lookup and
' INI settings. Query results come back as DataTable or DataRow, and new call and directory
' records are identified by Guid. CompleteCallRecord takes a call Guid of the kind
' CreateCallRecord returns. The file also declares IDragSource and IDragTarget, a pair of
' interfaces for drag-and-drop that use Windows Forms DragDropEffects.
Option Strict On
Option Explicit On 

Imports VelroTo.SIP

Public Interface IClientData

    Function GetAllAlerts() As DataTable
    Function TotalAlertEntries() As Integer
    ''' <summary>
    ''' Alerts are keyed by phone number, not by a call Guid.
    ''' </summary>
    Sub UpdateAlertLevel(ByVal number As String, ByVal alertLevel As PhonecallRecord.AlertType)
    ''' <summary>
    ''' Returns the new record's Guid. Gender, age and rating are Byte, so each must fit in 0 to
    ''' 255.
    ''' </summary>
    Function CreateCallRecord(ByVal startTime As Date, ByVal number As String, _
                              ByVal inbound As Boolean, ByVal name As String, ByVal location As String, _
                              ByVal point As String, ByVal category As String, _
                              ByVal postalAddress As String, ByVal soloGroup As String, _
                              ByVal lineGroup As String, ByVal gender As Byte, ByVal age As Byte, ByVal rating As Byte) As Guid
    Function CompleteCallRecord(ByVal callGuid As Guid, ByVal callLength As TimeSpan) As Guid
    Function LookupPreviousCallDataRemote(ByVal number As String) As DataTable
    Function GetCallRecordRemote(ByVal callGuid As Guid) As DataTable
    ''' <summary>
    ''' Results are bounded by startTime and endTime and limited to one soloGroup. The FilterBy
    ''' variants add a single filterText.
    ''' </summary>
    Function GetCallLog(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String) As DataTable
    Function PurgeLog(ByVal beforeTime As Date, ByVal soloGroup As String) As Integer
    Sub FixCallLogLengths(ByVal soloGroup As String)
    Function GetCallsByNumber(ByVal number As String, ByVal soloGroup As String) As DataTable
    Function GetCallsByName(ByVal name As String, ByVal soloGroup As String) As DataTable
    ''' <summary>
    ''' This function and the next three share the signature of the GetCallLogWithFilter delegate,
    ''' so each can be stored in such a delegate.
    ''' </summary>
    Function GetCallLogFilterByNumber(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable
    Function GetCallLogFilterByPoint(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable
    Function GetCallLogFilterByName(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable
    Function GetCallLogFilterByLocation(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable
    ''' <summary>
    ''' Unlike CreateCallRecord, the caller supplies the Guid here. AddCallRecordingLink then joins
    ''' that Guid to a call Guid.
    ''' </summary>
    Sub CreateRecordingRecord(ByVal recordingGuid As Guid, ByVal recordingTime As Date, ByVal recordingLength As Integer, ByVal bitRate As Integer, ByVal sampleRate As Integer, ByVal channels As Integer)
    Sub AddCallRecordingLink(ByVal recordingGuid As Guid, ByVal callGuid As Guid)
    Function GetRecordingGuidsByRecordingTime(ByVal recordingTime As Date) As DataTable
    Sub DeleteRecordingsByDate(ByVal recordingTime As Date)
    Function GetRecordingCalls(ByVal recordingGuid As Guid) As DataTable
    Function GetDirectory(ByVal directoryGroup As String, ByVal maxRows As Integer) As DataTable
    Function GetDirectoryRecordRemote(ByVal entryGuid As Guid) As DataTable
    ''' <summary>
    ''' This overload looks up a directory entry by number instead of by Guid.
    ''' </summary>
    Function GetDirectoryRecordRemote(ByVal number As String) As DataTable
    Function GetDirectories() As DataTable
    Function CreateDirectoryRecord(ByVal number As String, ByVal name As String, ByVal location As String, ByVal notes As String, ByVal directoryGroup As String) As Guid
    Sub UpdateDirectoryRecord(ByVal EntryGuid As Guid, ByVal number As String, ByVal name As String, ByVal location As String, ByVal notes As String, ByVal directoryGroup As String)
    Sub DeleteDirectoryRecord(ByVal EntryGuid As Guid)
    Function GetInternationalAreaCode(ByVal countryCode As String, ByVal longDistanceCode As String, ByVal areaCode As String) As String
    Function GetInternationalNumber(ByVal number As String) As String
    Function GetFullNumber(ByVal number As String) As String
    Function GetFullNumberRegEx(ByVal number As String) As String
    ''' <summary>
    ''' The codes are passed explicitly. The parameter order differs from the five-argument
    ''' GetInternationalNumber, which takes CountryCode before InternationalCode, so check the order
    ''' at each call site.
    ''' </summary>
    Function GetFullNumber(ByVal number As String, ByVal InternationalCode As String, ByVal CountryCode As String, ByVal LongDistanceCode As String, ByVal AreaCode As String) As String
    Function GetInternationalNumber(ByVal number As String, ByVal CountryCode As String, ByVal InternationalCode As String, ByVal LongDistanceCode As String, ByVal InternationalAreaCode As String) As String
    Function GetInternationalLocation(ByVal internationalNumber As String, ByVal international As Boolean) As String
    Function LookupLocationInformation(ByVal countryName As String, ByVal countryCode As String, ByVal regionName As String, ByVal cityName As String) As DataRow
    Function GetIniSetting(ByVal pSection As String, ByVal pKey As String, ByVal pDefault As String) As String
    Function IsLite() As Boolean

End Interface

''' <summary>
''' A drag source reports whether it can drag, supplies the data to carry for a given source object,
''' and is told the DragDropEffects that resulted.
''' </summary>
Public Interface IDragSource
    Function CanDrag() As Boolean
    Function GetDragData(ByVal source As Object) As Object
    Sub DragComplete(ByVal dropEffect As System.Windows.Forms.DragDropEffects)
End Interface

''' <summary>
''' A drop target chooses the DragDropEffects to allow from the event args and handles the drop
''' itself.
''' </summary>
Public Interface IDragTarget
    Function GetDragEffect(ByVal e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects
    Sub DragDropped(ByVal e As System.Windows.Forms.DragEventArgs)
End Interface
