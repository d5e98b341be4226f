' Stores and queries phone-call rows in a Call table, joined with Alert levels by number and, on
' the OleDb path, with linked Recording rows. Most [Call] methods first check Globals.IsBuddy:
' when it is set, creation, completion and reads are forwarded to
' CoreDataProvider.CoreClientDataConnection.CoreClientData and the single-field updates write
' nothing. Otherwise each method builds a KiteCommandProvider with named parameters and runs it on
' the shared CoreDataProvider.Instance. Where the SQL differs, Globals.DataProvider picks the
' OleDb text or the SQL Server text. CoreDataProvider builds that single instance during type
' initialization, from the settings INI file or a default connection string, and also holds the
' group names read from the same file.
Imports VelroTo.Common

Namespace Data

#Region "Call"
''' <summary>
''' Holds no state of its own; every member is Shared, so every call reaches either the forwarding
''' client or CoreDataProvider.Instance.
''' </summary>
Public Class [Call]
    ''' <summary>
    ''' In the IsBuddy case the returned GUID is whatever CoreClientData gives back. Otherwise the
    ''' key is made here, so the caller has it without reading the row back. The insert leaves
    ''' screened, prizeDetails and callLength unset, so a new row stays out of the log queries until
    ''' CompleteCallRecord or FixCallLogLengths fills callLength.
    ''' </summary>
    Public Shared Function CreateCallRecord(ByVal startTime As Date, ByVal number As String, ByVal inbound As Boolean, ByVal name As String, ByVal location As String, ByVal point As String, ByVal category As String, ByVal postalAddress As String, ByVal soloGroup As String, ByVal lineGroup As String, ByVal gender As Byte, ByVal age As Byte, ByVal rating As Byte) As Guid
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.CreateCallRecord(startTime, number, inbound, name, location, point, category, postalAddress, soloGroup, lineGroup, gender, age, rating)
        Else
            Using command As New KiteCommandProvider("INSERT INTO Call(CallGuid, StartTime,[Number],Inbound,[name],location,point,category,postalAddress,soloGroup,lineGroup,gender,age, rating) VALUES(@CallGuid,@StartTime,@Number,@Inbound,@name,@location,@point,@category,@postalAddress,@soloGroup,@lineGroup,@gender,@age, @rating);")
                ' The inserts, single-field updates and CompleteCallRecord all set this timeout to
                ' 1. The read queries, FixCallLogLengths and PurgeLog leave the provider default.
                command.CommandTimeout = 1
                ' The GUID is returned only after Execute comes back, so a failed insert raises an
                ' exception instead of handing out a key with no row.
                Dim newGuid As Guid = System.Guid.NewGuid
                command.AddParameter("@CallGuid", newGuid)
                command.AddParameter("@StartTime", startTime)
                command.AddParameter("@Number", number)
                command.AddParameter("@Inbound", inbound)
                ' These five text columns go through GenDbProvider.SqlNullStringParameter with the
                ' provider name from GetProvType, while soloGroup and lineGroup use plain
                ' AddParameter. Moving a column between the two forms changes how its value is
                ' bound.
                command.Instance.Parameters.Add(VelroTo.Sql.GenDbProvider.SqlNullStringParameter("@name", name, GetProvType))
                command.Instance.Parameters.Add(VelroTo.Sql.GenDbProvider.SqlNullStringParameter("@location", location, GetProvType))
                command.Instance.Parameters.Add(VelroTo.Sql.GenDbProvider.SqlNullStringParameter("@point", point, GetProvType))
                command.Instance.Parameters.Add(VelroTo.Sql.GenDbProvider.SqlNullStringParameter("@category", category, GetProvType))
                command.Instance.Parameters.Add(VelroTo.Sql.GenDbProvider.SqlNullStringParameter("@postalAddress", postalAddress, GetProvType))
                command.AddParameter("@soloGroup", soloGroup)
                command.AddParameter("@lineGroup", lineGroup)
                ' Byte arguments are widened with CInt before binding. For example, age 35 is sent
                ' as Integer 35, and the same applies to gender and rating.
                command.AddParameter("@gender", CInt(gender))
                command.AddParameter("@age", CInt(age))
                command.AddParameter("@rating", CInt(rating))
                CoreDataProvider.Instance.Execute(command.Instance)
                Return newGuid
            End Using
        End If
    End Function

    ''' <summary>
    ''' Returns "OleDb" only for the OleDb setting and "SqlServer" for any other value. These are
    ''' the same two strings GetCoreDataProvider passes to the base constructor, so parameters and
    ''' connection agree.
    ''' </summary>
    Private Shared Function GetProvType() As String
        If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
            Return "OleDb"
        Else
            Return "SqlServer"
        End If
    End Function

    ''' <summary>
    ''' Routes one changed property to its single-column updater, converting propertyValue with
    ''' CStr, CByte or CBool first. A value that cannot convert throws there, before any SQL runs;
    ''' for example, CByte(300) overflows. Each updater returns without writing when IsBuddy is set.
    ''' </summary>
    Public Shared Sub UpdateCallProperty(ByVal dbCallGuid As Guid, ByVal propertyName As XScreen.Core.CallLogEventArgs.PropertyType, ByVal propertyValue As Object)
        Select Case propertyName
            Case CallLogEventArgs.PropertyType.Name
                UpdateName(dbCallGuid, CStr(propertyValue))
            Case CallLogEventArgs.PropertyType.Location
                UpdateLocation(dbCallGuid, CStr(propertyValue))
            Case CallLogEventArgs.PropertyType.Number
                UpdateNumber(dbCallGuid, CStr(propertyValue))
            Case CallLogEventArgs.PropertyType.Point
                UpdatePoint(dbCallGuid, CStr(propertyValue))
            Case CallLogEventArgs.PropertyType.Rating
                ' Converts twice before the update. For example, Integer 3 becomes Byte 3, then
                ' RatingType 3, then UpdateRating stores CInt 3.
                UpdateRating(dbCallGuid, CType(CByte(propertyValue), PhonecallRecord.RatingType))
            Case CallLogEventArgs.PropertyType.Screened
                UpdateScreened(dbCallGuid, CBool(propertyValue))
            Case CallLogEventArgs.PropertyType.Category
                UpdateCategory(dbCallGuid, CStr(propertyValue))
            Case CallLogEventArgs.PropertyType.PostalAddress
                UpdatePostalAddress(dbCallGuid, CStr(propertyValue))
            Case CallLogEventArgs.PropertyType.PrizeDetails
                UpdatePrizeDetails(dbCallGuid, CStr(propertyValue))
            Case CallLogEventArgs.PropertyType.Gender
                UpdateGender(dbCallGuid, CByte(propertyValue))
            Case CallLogEventArgs.PropertyType.Age
                'do not update age - if we have age then a CRM must be attached
                'technically this code should never run as the callrecord update should be blocked in phonecall.vb
            Case CallLogEventArgs.PropertyType.ScreenedButtonEnabled
                'do nothing
            Case CallLogEventArgs.PropertyType.AgeCategory
                'age ammended by caller to call log
                UpdateAge(dbCallGuid, CByte(propertyValue))
            ' Unlisted property types are only logged at verbose level; nothing is written.
            Case Else
                Log.General.WriteVerbose("Unexpected Phonecall_PropertyChanged - {0} - Change {1}", propertyName, propertyValue)
        End Select
    End Sub

    ''' <summary>
    ''' Returns silently when IsBuddy is set and does not forward the change, unlike
    ''' CreateCallRecord. An unknown GUID simply matches no row, so the statement changes nothing.
    ''' </summary>
    Public Shared Sub UpdateName(ByVal callGuid As Guid, ByVal name As String)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        ' The brackets keep name read as a column name; they are accepted in both Access SQL and
        ' T-SQL.
        Using command As New KiteCommandProvider("UPDATE Call SET [name]=@name WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@name", name)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    Public Shared Sub UpdateLocation(ByVal callGuid As Guid, ByVal location As String)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        ' Same pattern as UpdateName: the parameter value goes to one column of the row whose
        ' CallGuid matches.
        Using command As New KiteCommandProvider("UPDATE Call SET location=@location WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@location", location)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    Public Shared Sub UpdateNumber(ByVal callGuid As Guid, ByVal number As String)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        ' Changing the number here also changes which Alert row the log queries join to this call,
        ' since they join on Call.Number.
        Using command As New KiteCommandProvider("UPDATE Call SET [number]=@number WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@number", number)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    Public Shared Sub UpdatePoint(ByVal callGuid As Guid, ByVal point As String)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        Using command As New KiteCommandProvider("UPDATE Call SET point=@point WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@point", point)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    ''' <summary>
    ''' The enum is stored as its underlying integer value.
    ''' </summary>
    Public Shared Sub UpdateRating(ByVal callGuid As Guid, ByVal rating As PhonecallRecord.RatingType)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        ' Only the rating column changes; the other columns set by CreateCallRecord keep their
        ' values.
        Using command As New KiteCommandProvider("UPDATE Call SET rating=@rating WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@rating", CInt(rating))
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    ''' <summary>
    ''' The Boolean is bound as is; CreateCallRecord does not set this column, so until this runs
    ''' the row keeps the table default.
    ''' </summary>
    Public Shared Sub UpdateScreened(ByVal callGuid As Guid, ByVal screened As Boolean)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        Using command As New KiteCommandProvider("UPDATE Call SET screened=@screened WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@screened", screened)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    Public Shared Sub UpdateCategory(ByVal callGuid As Guid, ByVal category As String)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        ' Same single-column pattern, keyed on the call's GUID.
        Using command As New KiteCommandProvider("UPDATE Call SET category=@category WHERE callguid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@category", category)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    Public Shared Sub UpdatePostalAddress(ByVal callGuid As Guid, ByVal postalAddress As String)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        ' Plain AddParameter is used here, whereas CreateCallRecord binds postalAddress through
        ' SqlNullStringParameter.
        Using command As New KiteCommandProvider("UPDATE Call SET postalAddress=@postalAddress WHERE callguid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@postalAddress", postalAddress)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    ''' <summary>
    ''' CreateCallRecord never sets prizeDetails; this method is the only writer of that column in
    ''' this class.
    ''' </summary>
    Public Shared Sub UpdatePrizeDetails(ByVal callGuid As Guid, ByVal prizeDetails As String)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        Using command As New KiteCommandProvider("UPDATE Call SET prizeDetails=@prizeDetails WHERE callguid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@prizeDetails", prizeDetails)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    ''' <summary>
    ''' The Byte is widened to Integer before binding, as in CreateCallRecord.
    ''' </summary>
    Public Shared Sub UpdateGender(ByVal callGuid As Guid, ByVal gender As Byte)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        Using command As New KiteCommandProvider("UPDATE Call SET [gender]=@gender WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@gender", CInt(gender))
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    ''' <summary>
    ''' Reached from the AgeCategory case of UpdateCallProperty; the Age case writes nothing.
    ''' </summary>
    Public Shared Sub UpdateAge(ByVal callGuid As Guid, ByVal Age As Byte)
        If Globals.IsBuddy Then
            Exit Sub
        End If
        Using command As New KiteCommandProvider("UPDATE Call SET [age]=@age WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            command.AddParameter("@age", CInt(Age))
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    ''' <summary>
    ''' Filling callLength is what makes a row visible to GetTop, GetCallLog, the filter queries and
    ''' GetCallsByNumber/Name, because they all skip rows whose callLength is null.
    ''' </summary>
    Public Shared Function CompleteCallRecord(ByVal callGuid As Guid, ByVal callLength As TimeSpan) As Guid
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.CompleteCallRecord(callGuid, callLength)
        End If
        Using command As New KiteCommandProvider("UPDATE Call SET callLength=@callLength WHERE CallGuid=@callguid")
            command.CommandTimeout = 1
            ' The length is stored as fractional seconds. For example, 00:01:05.250 is stored as
            ' 65.25.
            command.AddParameter("@callLength", callLength.TotalSeconds)
            command.AddParameter("@callguid", callGuid)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Get a call record for the most recently logged call associated with a given number. 
    ''' </summary>
    ''' <param name="number">The number for which to find a matching previous call</param>
    ''' <returns>A call record or Nothing</returns>
    Public Shared Function LookupPreviousCallData(ByVal number As String) As DataRow
        ' The forwarded call returns a whole table; only its first row is used, and Nothing is
        ' returned when the table is Nothing or empty.
        If Globals.IsBuddy Then
            Dim queryDT As DataTable = CoreDataProvider.CoreClientDataConnection.CoreClientData.LookupPreviousCallDataRemote(number)
            If queryDT IsNot Nothing AndAlso queryDT.Rows.Count > 0 Then
                Return queryDT.Rows(0)
            Else
                Return Nothing
            End If
        Else
            ' TOP 1 with ORDER BY StartTime DESC picks the latest call for the number. The LEFT
            ' JOIN keeps the call when no Alert row exists, giving a null AlertLevel. No
            ' callLength filter is applied, so a call not yet completed can be returned.
            Using command As New KiteCommandProvider("SELECT TOP 1 Call.*, Alert.AlertLevel FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number WHERE Call.number=@Number ORDER BY StartTime DESC")
                command.AddParameter("@number", number)
                ' GetDataRow returns the single row of this result for the caller.
                Return CoreDataProvider.Instance.GetDataRow(command.Instance)
            End Using
        End If
    End Function

    ''' <summary>
    ''' Get a call record for most recent call as a datatable associated with a given number. 
    ''' </summary> 
    ''' <returns>A datatable</returns>
    Public Shared Function LookupPreviousCallDataAsDT(ByVal number As String) As DataTable
        ' Has no IsBuddy check and always queries the local provider. TOP 1 limits the table to at
        ' most one row, and the table has zero rows when the number was never logged.
        Using command As New KiteCommandProvider("SELECT TOP 1 Call.*, Alert.AlertLevel FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number WHERE Call.number=@Number ORDER BY StartTime DESC")
            command.AddParameter("@number", number)
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function


    Public Shared Function GetCallRecord(ByVal callGuid As Guid) As DataTable
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetCallRecordRemote(callGuid)
        End If

        ' There is one row per linked recording. A call with no recording still gives one row,
        ' because of the RIGHT JOIN from Recording, with its Recording columns null. The SQL
        ' Server query gives the call's last linked recording, from the Call row.
        Dim sqlQueryAccess As String = _
        "SELECT Call.*, Recording.*, Alert.AlertLevel " & _
        "FROM Recording RIGHT JOIN ((Call LEFT JOIN Alert ON Call.Number=Alert.Number) LEFT JOIN CallRecording ON Call.CallGuid = CallRecording.CallGuid) ON Recording.RecordingGuid = CallRecording.RecordingGuid " & _
        "WHERE Call.CallGuid=@callguid ORDER BY Recording.RecordingTime"

        ' The SQL Server text returns only Call columns plus AlertLevel, so callers on that
        ' provider get no Recording columns.
        Dim sqlQuerySql As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number " & _
        "WHERE CallGuid=@callguid"

        ' IIf evaluates both strings and returns Object, hence the ToString; the same selection
        ' appears in every provider-specific query below.
        Using command As New KiteCommandProvider(IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString)
            command.AddParameter("@callguid", callGuid)
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Sets callLength to 0 for every row of the group that still has a null length. This includes
    ''' a row for a call not yet passed to CompleteCallRecord, and afterwards the log queries list
    ''' those rows.
    ''' </summary>
    Public Shared Sub FixCallLogLengths(ByVal soloGroup As String)
        If Globals.IsBuddy Then
            CoreDataProvider.CoreClientDataConnection.CoreClientData.FixCallLogLengths(soloGroup)
        Else
            Using command As New KiteCommandProvider("UPDATE Call SET CallLength=0 WHERE CallLength IS NULL AND soloGroup=@soloGroup")
                command.AddParameter("@soloGroup", soloGroup)
                CoreDataProvider.Instance.Execute(command.Instance)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' -1 is below the TOP threshold in GetTop, so no TOP clause is added and every completed call
    ''' is returned.
    ''' </summary>
    Public Shared Function GetAll() As DataTable
        Return GetTop(-1)
    End Function

    ''' <summary>
    ''' Has no IsBuddy check and always reads the local provider. Both texts return only completed
    ''' calls across all groups.
    ''' </summary>
    Public Shared Function GetTop(ByVal top As Long) As DataTable
        Dim queryTemplate As String

        ' On the OleDb path, ordering by StartTime, then CallGuid, then RecordingTime keeps the
        ' rows of one call together, with its recordings in time order. A call with several
        ' recordings yields several rows.
        Dim sqlQueryAccess As String = _
        "SELECT {topClause} Call.*, Recording.*, Alert.AlertLevel " & _
        "FROM Recording RIGHT JOIN ((Call LEFT JOIN Alert ON Call.Number = Alert.Number) LEFT JOIN CallRecording ON Call.CallGuid = CallRecording.CallGuid) ON Recording.RecordingGuid = CallRecording.RecordingGuid " & _
        "WHERE ((Not (Call.[callLength]) Is Null)) ORDER BY Call.StartTime, Call.CallGuid, Recording.RecordingTime"

        Dim sqlQuerySql As String = _
        "SELECT {topClause} Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number " & _
        "WHERE NOT callLength IS NULL " & _
        "ORDER BY StartTime"

        queryTemplate = IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString

        Dim topClause As String = ""
        ' Only a positive value adds a clause. For example, 50 gives "TOP 50", while 0 or -1
        ' leaves the placeholder empty. Because top is a Long, the spliced text can contain only
        ' digits.
        If top > 0 Then topClause = "TOP " & top.ToString

        ' An empty clause leaves a double space after SELECT, which both dialects accept.
        Dim sqlQuery = queryTemplate.Replace("{topClause}", topClause)

        Using command As New KiteCommandProvider(sqlQuery)
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Selects completed calls of one group in the half-open range [startTime, endTime). For
    ''' example, a day from midnight to the next midnight excludes a call starting exactly at the
    ''' next midnight, which falls into the following day's range.
    ''' </summary>
    Public Shared Function GetCallLog(ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal soloGroup As String) As DataTable
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetCallLog(startTime, endTime, soloGroup)
        End If

        Dim sqlQueryAccess As String = _
        "SELECT Call.*, Recording.*, Alert.AlertLevel " & _
        "FROM Recording RIGHT JOIN ((Call LEFT JOIN Alert ON Call.Number = Alert.Number) LEFT JOIN CallRecording ON Call.CallGuid = CallRecording.CallGuid) ON Recording.RecordingGuid = CallRecording.RecordingGuid " & _
        "WHERE StartTime>=@startTime AND starttime<@endtime AND soloGroup=@soloGroup AND ((Not (Call.[callLength]) Is Null)) ORDER BY Call.StartTime, Call.CallGuid, Recording.RecordingTime"

        Dim sqlQuerySql As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number " & _
        "WHERE StartTime>=@startTime " & _
        "AND starttime<@endtime " & _
        "AND soloGroup=@soloGroup " & _
        "AND NOT callLength IS NULL " & _
        "ORDER BY StartTime"

        Using command As New KiteCommandProvider(IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString)
            ' With OleDb, parameters bind by position rather than name, so these AddParameter
            ' calls must stay in the order the placeholders appear: start, end, group. The
            ' differing letter case of the names does not matter there.
            command.AddParameter("@StartTime", startTime)
            command.AddParameter("@endTime", endTime)
            command.AddParameter("@soloGroup", soloGroup)
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Matches the filter as a substring of Call.Number within the same range, group and
    ''' completed-call rules as GetCallLog. An empty filter gives '%%' and matches every non-null
    ''' number, and any wildcard characters in filterText keep their LIKE meaning.
    ''' </summary>
    Public Shared Function GetCallLogFilterByNumber(ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal soloGroup As String, ByVal filterText As String) As DataTable
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetCallLogFilterByNumber(startTime, endTime, soloGroup, filterText)
        End If

        Dim sqlQueryAccess As String = _
        "SELECT Call.*, Recording.*, Alert.AlertLevel " & _
        "FROM Recording RIGHT JOIN ((Call LEFT JOIN Alert ON Call.Number = Alert.Number) LEFT JOIN CallRecording ON Call.CallGuid = CallRecording.CallGuid) ON Recording.RecordingGuid = CallRecording.RecordingGuid " & _
        "WHERE StartTime>=@startTime AND starttime<@endtime AND soloGroup=@soloGroup AND ((Not (Call.[callLength]) Is Null)) AND (Call.Number LIKE '%' + @filter + '%') ORDER BY Call.StartTime, Call.CallGuid, Recording.RecordingTime"

        Dim sqlQuerySql As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number " & _
        "WHERE StartTime>=@startTime " & _
        "AND starttime<@endtime " & _
        "AND soloGroup=@soloGroup " & _
        "AND NOT callLength IS NULL " & _
        "AND Call.Number LIKE '%' + @filter + '%' " & _
        "ORDER BY StartTime"

        Using command As New KiteCommandProvider(IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString)
            ' The filter is added last because it is the last placeholder in both texts; on OleDb,
            ' this order is what binds each value to its slot.
            command.AddParameter("@StartTime", startTime)
            command.AddParameter("@endTime", endTime)
            command.AddParameter("@soloGroup", soloGroup)
            command.AddParameter("@filter", filterText)
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Same as GetCallLogFilterByNumber, but the substring test is on Point, so rows with a null
    ''' Point never match.
    ''' </summary>
    Public Shared Function GetCallLogFilterByPoint(ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal soloGroup As String, ByVal filterText As String) As DataTable

        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetCallLogFilterByPoint(startTime, endTime, soloGroup, filterText)
        End If

        Dim sqlQueryAccess As String = _
        "SELECT Call.*, Recording.*, Alert.AlertLevel " & _
        "FROM Recording RIGHT JOIN ((Call LEFT JOIN Alert ON Call.Number = Alert.Number) LEFT JOIN CallRecording ON Call.CallGuid = CallRecording.CallGuid) ON Recording.RecordingGuid = CallRecording.RecordingGuid " & _
        "WHERE StartTime>=@startTime AND starttime<@endtime AND soloGroup=@soloGroup AND ((Not (Call.[callLength]) Is Null)) AND (Point LIKE '%' + @filter + '%') ORDER BY Call.StartTime, Call.CallGuid, Recording.RecordingTime"

        Dim sqlQuerySql As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number " & _
        "WHERE StartTime>=@startTime " & _
        "AND starttime<@endtime " & _
        "AND soloGroup=@soloGroup " & _
        "AND NOT callLength IS NULL " & _
        "AND Point LIKE '%' + @filter + '%' " & _
        "ORDER BY StartTime"

        Using command As New KiteCommandProvider(IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString)
            command.AddParameter("@StartTime", startTime)
            command.AddParameter("@endTime", endTime)
            command.AddParameter("@soloGroup", soloGroup)
            command.AddParameter("@filter", filterText)
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Same range, group and completed-call rules, with a substring test on Name; a null Name never
    ''' matches, even for an empty filter.
    ''' </summary>
    Public Shared Function GetCallLogFilterByName(ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal soloGroup As String, ByVal filterText As String) As DataTable

        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetCallLogFilterByName(startTime, endTime, soloGroup, filterText)
        End If

        Dim sqlQueryAccess As String = _
        "SELECT Call.*, Recording.*, Alert.AlertLevel " & _
        "FROM Recording RIGHT JOIN ((Call LEFT JOIN Alert ON Call.Number = Alert.Number) LEFT JOIN CallRecording ON Call.CallGuid = CallRecording.CallGuid) ON Recording.RecordingGuid = CallRecording.RecordingGuid " & _
        "WHERE StartTime>=@startTime AND starttime<@endtime AND soloGroup=@soloGroup AND ((Not (Call.[callLength]) Is Null)) AND (Name LIKE '%' + @filter + '%') ORDER BY Call.StartTime, Call.CallGuid, Recording.RecordingTime"

        Dim sqlQuerySql As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number " & _
        "WHERE StartTime>=@startTime " & _
        "AND starttime<@endtime " & _
        "AND soloGroup=@soloGroup " & _
        "AND NOT callLength IS NULL " & _
        "AND Name LIKE '%' + @filter + '%' " & _
        "ORDER BY StartTime"

        Using command As New KiteCommandProvider(IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString)
            command.AddParameter("@StartTime", startTime)
            command.AddParameter("@endTime", endTime)
            command.AddParameter("@soloGroup", soloGroup)
            command.AddParameter("@filter", filterText)
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Same pattern, testing Location; the four filter methods differ only in the column named in
    ''' the LIKE clause.
    ''' </summary>
    Public Shared Function GetCallLogFilterByLocation(ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal soloGroup As String, ByVal filterText As String) As DataTable

        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetCallLogFilterByLocation(startTime, endTime, soloGroup, filterText)
        End If

        Dim sqlQueryAccess As String = _
        "SELECT Call.*, Recording.*, Alert.AlertLevel " & _
        "FROM Recording RIGHT JOIN ((Call LEFT JOIN Alert ON Call.Number = Alert.Number) LEFT JOIN CallRecording ON Call.CallGuid = CallRecording.CallGuid) ON Recording.RecordingGuid = CallRecording.RecordingGuid " & _
        "WHERE StartTime>=@startTime AND starttime<@endtime AND soloGroup=@soloGroup AND ((Not (Call.[callLength]) Is Null)) AND (Location LIKE '%' + @filter + '%') ORDER BY Call.StartTime, Call.CallGuid, Recording.RecordingTime"

        Dim sqlQuerySql As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number " & _
        "WHERE StartTime>=@startTime " & _
        "AND starttime<@endtime " & _
        "AND soloGroup=@soloGroup " & _
        "AND NOT callLength IS NULL " & _
        "AND Location LIKE '%' + @filter + '%' " & _
        "ORDER BY StartTime"

        Using command As New KiteCommandProvider(IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString)
            command.AddParameter("@StartTime", startTime)
            command.AddParameter("@endTime", endTime)
            command.AddParameter("@soloGroup", soloGroup)
            command.AddParameter("@filter", filterText)
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Uses exact equality rather than LIKE, across all dates in the group. A null number is sent
    ''' as an empty string, so it matches rows stored with an empty number and never rows where
    ''' number is NULL.
    ''' </summary>
    Public Shared Function GetCallsByNumber(ByVal number As String, ByVal soloGroup As String) As DataTable
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetCallsByNumber(number, soloGroup)
        End If

        ' Unlike GetCallLog, this OleDb text does not join Recording, so each call appears once
        ' per matching Alert row on both providers.
        Dim sqlQueryAccess As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number = Alert.Number " & _
        "WHERE soloGroup=@soloGroup " & _
        "AND ((Not (Call.[callLength]) Is Null)) " & _
        "AND (Call.[number]=@number) " & _
        "ORDER BY Call.StartTime, Call.CallGuid"

        Dim sqlQuerySql As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number = Alert.Number " & _
        "WHERE soloGroup=@soloGroup " & _
        "AND NOT callLength IS NULL " & _
        "AND (Call.[number]=@number) " & _
        "ORDER BY StartTime"

        Using command As New KiteCommandProvider(IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString)
            command.AddParameter("@soloGroup", soloGroup)
            command.AddParameter("@number", IIf(number Is Nothing, String.Empty, number))
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Same as GetCallsByNumber but on the name column, including the change of a null name to an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetCallsByName(ByVal name As String, ByVal soloGroup As String) As DataTable
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetCallsByName(name, soloGroup)
        End If

        Dim sqlQueryAccess As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number = Alert.Number " & _
        "WHERE soloGroup=@soloGroup " & _
        "AND ((Not (Call.[callLength]) Is Null)) " & _
        "AND (Call.[name]=@name) " & _
        "ORDER BY Call.StartTime, Call.CallGuid"

        Dim sqlQuerySql As String = _
        "SELECT Call.*, Alert.AlertLevel " & _
        "FROM Call LEFT JOIN Alert ON Call.Number = Alert.Number " & _
        "WHERE soloGroup=@soloGroup " & _
        "AND NOT callLength IS NULL " & _
        "AND (Call.[name]=@name) " & _
        "ORDER BY StartTime"

        Using command As New KiteCommandProvider(IIf(Globals.DataProvider = IApplicationType.DataProvider.OleDb, sqlQueryAccess, sqlQuerySql).ToString)
            command.AddParameter("@soloGroup", soloGroup)
            command.AddParameter("@name", IIf(name Is Nothing, String.Empty, name))
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' Returns the count reported by Execute, or the forwarded result when IsBuddy is set. Unlike
    ''' the log queries' upper bound, the bound here is inclusive, so a call whose StartTime equals
    ''' beforeTime is deleted.
    ''' </summary>
    Public Shared Function PurgeLog(ByVal beforeTime As DateTime, ByVal soloGroup As String) As Integer
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.PurgeLog(beforeTime, soloGroup)
        End If
        ' The statement names only the Call table, for the given group; it does not name
        ' CallRecording, Recording or Alert.
        Using command As New KiteCommandProvider("DELETE FROM Call WHERE StartTime<=@startTime AND soloGroup=@soloGroup")
            command.AddParameter("@StartTime", beforeTime)
            command.AddParameter("@soloGroup", soloGroup)
            Return CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Function

End Class
#End Region

#Region "CoreDataProvider"
''' <summary>
''' Extends GenDbProvider with one process-wide instance that every local query in [Call] runs on,
''' plus the group names read from settings.
''' </summary>
Public Class CoreDataProvider : Inherits VelroTo.Sql.GenDbProvider
    ''' <summary>
    ''' Read by each forwarding branch in [Call]; if it is Nothing when IsBuddy is set, those
    ''' branches throw NullReferenceException.
    ''' </summary>
    Public Shared Property CoreClientDataConnection() As RemotingClientData
    ''' <summary>
    ''' Shared initializers run in textual order, so the connection is built first, and _DataGroup
    ''' must stay below _SoloGroup because it uses it as a default.
    ''' </summary>
    Private Shared _Instance As CoreDataProvider = GetCoreDataProvider()
    ''' <summary>
    ''' If the INI has no SoloGroup key, "Group1" is used. It is read once and is then the default
    ''' for DataGroup, so with no SoloGroup and no DataGroup keys, DataGroup is "Group1".
    ''' </summary>
    Private Shared _SoloGroup As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "data", "SoloGroup", "Group1")
    Private Shared _DataGroup As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "data", "DataGroup", CoreDataProvider._SoloGroup)

    ''' <summary>
    ''' Before logging, the constructor replaces the literal that GetCoreDataProvider formats into
    ''' its default strings with asterisks. Only that exact text is masked.
    ''' </summary>
    Public Sub New(ByVal cn As String, ByVal provType As String)
        MyBase.New(cn, provType)
        Log.General.WriteLine("DB connection string '{0}'", cn.Replace("YOUR_DB_PASSWORD", _
        "********"))
    End Sub

    ''' <summary>
    ''' A calldb entry under [data] in the INI overrides the built default for either provider. The
    ''' OleDb default joins DataPath() and DBFileName with nothing between them, so DataPath must
    ''' already end with a separator; the SQL Server default allows 5 seconds to connect.
    ''' </summary>
    Private Shared Function GetCoreDataProvider() As CoreDataProvider
        If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
            Dim connection As String = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0}{1};Persist Security Info=True;Jet OLEDB:Database Password={2};", Globals.DataPath(), Globals.DBFileName, "YOUR_DB_PASSWORD")
            Return New CoreDataProvider(VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "data", "calldb", connection), "OleDb")
        Else
            Dim sqlServerDefaultConnection As String = String.Format("server=(local)\phonebox;database=Solo;Trusted_Connection=False;User Id=sa;Password={0};Connection Timeout = 5", "YOUR_DB_PASSWORD")
            Return New CoreDataProvider(VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "data", "calldb", sqlServerDefaultConnection), "SqlServer")
        End If
    End Function

    ''' <summary>
    ''' Has no setter, so every caller gets the same object for the life of the process.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As CoreDataProvider
        Get
            Return _Instance
        End Get
    End Property

    ''' <summary>
    ''' The setter changes only the in-memory value; it does not write it back to the INI file.
    ''' </summary>
    Public Shared Property DataGroup() As String
        Get
            Return _DataGroup
        End Get
        Set(ByVal value As String)
            _DataGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Overloads hides the base property only when accessed through a CoreDataProvider reference.
    ''' The getter returns the base value and the setter discards the value, so the connection
    ''' chosen in GetCoreDataProvider stays in place.
    ''' </summary>
    Public Overloads Property ConnectionString() As VelroTo.Sql.SqlConnectionString
        Get
            Return MyBase.ConnectionString
        End Get
        Set(ByVal value As VelroTo.Sql.SqlConnectionString)
            'Don't let this change! 
        End Set
    End Property

End Class
#End Region

End Namespace
