''' <summary>
''' Names the fields a call log query can filter on.
''' </summary>
Public Enum CallLogFilterType
    Criteria
    Name
    Location
    Point
    Number
End Enum

''' <summary>
''' Has the same signature as the GetCallLogFilterBy functions of IClientData.
''' </summary>
Public Delegate Function GetCallLogWithFilter(ByVal startTime As Date, ByVal endTime As Date, ByVal soloGroup As String, ByVal filterText As String) As DataTable
