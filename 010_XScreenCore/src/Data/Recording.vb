' Shared data access for recording rows and their links to calls, stored in the Recording and
' CallRecording tables. Most methods branch on Globals.IsBuddy. When it is set, the request is
' passed to the client data connection. Otherwise a parameterized SQL command is built with a
' command timeout of 1 and run through CoreDataProvider.Instance. GetAll and GetTop have no such
' branch and always query locally. Deleting by date removes call links before the recordings they
' point to.
Imports VelroTo.Advantech
Imports VelroTo.SIP
Imports VelroTo.VX
Imports PhoneBOX.Audio
Namespace Data
Public Class Recording

    ''' <summary>
    ''' Inserts one Recording row; linking it to calls is a separate step through
    ''' AddCallRecordingLink.
    ''' </summary>
    Public Shared Sub CreateRecordingRecord(ByVal recordingGuid As Guid, ByVal recordingTime As DateTime, ByVal recordingLength As Integer, ByVal bitRate As Integer, ByVal sampleRate As Integer, ByVal channels As Integer)

        If Globals.IsBuddy Then

            CoreDataProvider.CoreClientDataConnection.CoreClientData.CreateRecordingRecord(recordingGuid, recordingTime, recordingLength, bitRate, sampleRate, channels)

        Else
            Using cp As New KiteCommandProvider("INSERT INTO Recording(RecordingGuid, RecordingTime, RecordingLength, BitRate, SampleRate, Channels) VALUES(@RecordingGuid, @RecordingTime, @RecordingLength, @BitRate, @SampleRate, @Channels)")
                cp.CommandTimeout = 1
                cp.AddParameter("@RecordingGuid", recordingGuid)
                cp.AddParameter("@RecordingTime", recordingTime)
                cp.AddParameter("@RecordingLength", recordingLength)
                cp.AddParameter("@BitRate", bitRate)
                cp.AddParameter("@SampleRate", sampleRate)
                cp.AddParameter("@Channels", channels)
                CoreDataProvider.Instance.Execute(cp.Instance)
            End Using
        End If

    End Sub

    Public Shared Function GetAll() As DataTable
        Return GetTop()
    End Function

    ''' <summary>
    ''' Because of the inner join, only recordings with at least one call link are returned, one row
    ''' per link, so a recording tied to two calls appears twice.
    ''' </summary>
    Public Shared Function GetTop(Optional ByVal top As Long = -1) As DataTable

        Dim sql As String
        sql = "SELECT {0} cr.CallGuid, r.RecordingGuid, r.RecordingTime, r.RecordingLength, r.BitRate, r.SampleRate, r.Channels FROM Recording r INNER JOIN CallRecording cr on r.RecordingGuid = cr.RecordingGuid"

        Dim dt As DataTable

        Dim msg As String = ""
        ' A positive top inserts "TOP n": top = 10 gives "SELECT TOP 10 cr.CallGuid, …". The
        ' default -1, or 0, leaves the placeholder empty and returns every row.
        If top > 0 Then msg = "TOP " + top.ToString
        sql = sql.Replace("{0}", msg)
        Using cp As New KiteCommandProvider(sql)
            dt = CoreDataProvider.Instance.GetDataTable(cp.Instance)
        End Using
        Return dt

    End Function

    ''' <summary>
    ''' Returns one row per call linked to the given recording; a recording with no links gives an
    ''' empty table.
    ''' </summary>
    Public Shared Function GetRecordingCalls(ByVal recordingGuid As Guid) As DataTable

        If Globals.IsBuddy Then

            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetRecordingCalls(recordingGuid)

        Else
        Dim dt As DataTable

        Using cp As New KiteCommandProvider("SELECT cr.CallGuid, r.RecordingGuid, r.RecordingTime, r.RecordingLength, r.BitRate, r.SampleRate, r.Channels FROM Recording r INNER JOIN CallRecording cr on r.RecordingGuid = cr.RecordingGuid WHERE r.recordingGuid = @RecordingGuid")
            cp.CommandTimeout = 1
            cp.AddParameter("@RecordingGuid", recordingGuid)
            dt = CoreDataProvider.Instance.GetDataTable(cp.Instance)
        End Using

        Return dt

        End If

    End Function

    ''' <summary>
    ''' The parameters come recording first, but the SQL binds CallGuid first, so callers must keep
    ''' the order used in this signature.
    ''' </summary>
    Public Shared Sub AddCallRecordingLink(ByVal recordingGuid As Guid, ByVal callGuid As Guid)

        If Globals.IsBuddy Then

            CoreDataProvider.CoreClientDataConnection.CoreClientData.AddCallRecordingLink(recordingGuid, callGuid)

        Else
        Using cp As New KiteCommandProvider("INSERT INTO CallRecording (CallGuid, RecordingGuid) VALUES (@CallGuid, @RecordingGuid)")
            cp.CommandTimeout = 1
            cp.AddParameter("@CallGuid", callGuid)
            cp.AddParameter("@RecordingGuid", recordingGuid)
                CoreDataProvider.Instance.Execute(cp.Instance)

        End Using
        End If

    End Sub

    ''' <summary>
    ''' Selects recordings strictly earlier than recordingTime; one made at exactly that time is not
    ''' returned.
    ''' </summary>
    Public Shared Function GetRecordingGuidsByRecordingTime(ByVal recordingTime As DateTime) As DataTable

        Dim dt As DataTable
        If Globals.IsBuddy Then

            dt = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetRecordingGuidsByRecordingTime(recordingTime)

        Else
        Using cp As New KiteCommandProvider("SELECT RecordingGuid FROM Recording WHERE RecordingTime < @RecordingTime")
            cp.CommandTimeout = 1
            cp.AddParameter("@RecordingTime", recordingTime)
                dt = CoreDataProvider.Instance.GetDataTable(cp.Instance)
            End Using
        End If

        Return dt

    End Function

    Public Shared Sub DeleteRecordingsByDate(ByVal recordingTime As DateTime)

        If Globals.IsBuddy Then

            CoreDataProvider.CoreClientDataConnection.CoreClientData.DeleteRecordingsByDate(recordingTime)

        Else

        ' Links go first because their subquery reads Recording. If the recordings were deleted
        ' first, the subquery would match nothing and the link rows would remain.
        Using cp As New KiteCommandProvider("DELETE * FROM CallRecording WHERE RecordingGuid IN (SELECT RecordingGuid FROM Recording WHERE RecordingTime < @RecordingTime)")
            cp.CommandTimeout = 1
            cp.AddParameter("@RecordingTime", recordingTime)
                CoreDataProvider.Instance.Execute(cp.Instance)
        End Using

        ' Uses the same strict "earlier than" cut-off as the link delete, so both statements cover
        ' the same recordings.
        Using cp As New KiteCommandProvider("DELETE * FROM Recording WHERE RecordingTime < @RecordingTime")
            cp.CommandTimeout = 1
            cp.AddParameter("@RecordingTime", recordingTime)
                CoreDataProvider.Instance.Execute(cp.Instance)
            End Using
        End If
    End Sub

End Class
End Namespace
