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
    ''' Makes this session's row in the Call table, filled from the caller's last call, for a
    ''' provider's session (VX, Nx) that has no call record of its own. The number is stored in the
    ''' form SetCLI looks it up by, so that the caller's next call finds this one and his alert.
    ''' </summary>
    Protected Sub CreateCallRecord(ByVal received As Boolean, ByVal lineGroup As String)
        Dim last As New PhonecallRecord(Guid.Empty)
        If PreviousCallData IsNot Nothing Then last = New PhonecallRecord(PreviousCallData)
        Dim number As String = Data.Locations.GetFullNumber(GetCLI)
        SetPhonecall(New PhonecallRecord(Data.Call.CreateCallRecord(Now, number, received, last.Name, last.Location, last.Point, last.Category, last.PostalAddress, Data.CoreDataProvider.DataGroup, lineGroup, last.Gender, last.AgeRating, last.Rating)) With
                     {.Number = number, .Inbound = received, .Name = last.Name, .Location = last.Location, .Point = last.Point, .Category = last.Category, .PostalAddress = last.PostalAddress, .Gender = last.Gender, .AgeRating = last.AgeRating, .Rating = last.Rating, .AlertLevel = last.AlertLevel})
    End Sub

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
