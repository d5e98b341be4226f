Partial Public Class PhonecallRecord

    ''' <summary>
    ''' Builds a record from a call-log row: the Call columns, Alert.AlertLevel and, where the
    ''' query returns them (the Access call-log queries), the Recording columns, which become the
    ''' record's one CallRecordingRecord. A null or absent column leaves the property at its
    ''' default; a null number becomes "".
    ''' </summary>
    Public Sub New(ByVal row As DataRow)
        Me.New(CType(row("CallGuid"), Guid))
        StartTime = CDate(row("StartTime"))
        Number = CStr(ColumnValue(row, "Number", String.Empty))
        Name = CStr(ColumnValue(row, "Name", Nothing))
        Location = CStr(ColumnValue(row, "Location", Nothing))
        Point = CStr(ColumnValue(row, "Point", Nothing))
        Category = CStr(ColumnValue(row, "Category", Nothing))
        PostalAddress = CStr(ColumnValue(row, "PostalAddress", Nothing))
        PrizeDetails = CStr(ColumnValue(row, "PrizeDetails", Nothing))
        Inbound = CBool(ColumnValue(row, "Inbound", False))
        Screened = CBool(ColumnValue(row, "Screened", False))
        Gender = CType(CInt(ColumnValue(row, "Gender", 0)), GenderType)
        AgeRating = CType(CInt(ColumnValue(row, "Age", 0)), AgeCategory)
        Rating = CType(CInt(ColumnValue(row, "Rating", 0)), RatingType)
        AlertLevel = CType(CInt(ColumnValue(row, "AlertLevel", 0)), AlertType)
        If ColumnValue(row, "RecordingGuid", Nothing) IsNot Nothing Then
            CallRecordingRecords.Add(New CallRecordingRecord(DbCallGuid, CType(row("RecordingGuid"), Guid), CDate(row("RecordingTime")), CInt(row("RecordingLength")), CInt(row("BitRate")), CLng(row("SampleRate")), CInt(row("Channels")), False))
        End If
    End Sub

    Private Shared Function ColumnValue(ByVal row As DataRow, ByVal column As String, ByVal defaultValue As Object) As Object
        If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return defaultValue
        Return row(column)
    End Function

End Class
