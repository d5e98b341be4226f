Partial Public MustInherit Class PhonecallSession

    ''' <summary>
    ''' The newest logged call from this session's number (Call columns and Alert.AlertLevel), or
    ''' Nothing; a provider's session fills its new call record from it.
    ''' </summary>
    <NonSerialized()> Private _PreviousCallData As DataRow

    Protected ReadOnly Property PreviousCallData() As DataRow
        Get
            Return _PreviousCallData
        End Get
    End Property

    Public ReadOnly Property GUID() As Guid
        Get
            Return _GUID
        End Get
    End Property

    ''' <summary>
    ''' A failed lookup is logged and leaves no previous call.
    ''' </summary>
    Private Sub LookupPreviousCallData(ByVal number As String)
        _PreviousCallData = Nothing
        If String.IsNullOrEmpty(number) Then Exit Sub
        Try
            _PreviousCallData = Data.Call.LookupPreviousCallData(number)
        Catch ex As Exception
            Log.General.WriteWarning("LookupPreviousCallData - {0}", ex.Message)
        End Try
    End Sub

End Class
