Namespace Data
''' <summary>
''' Alert levels kept per caller number in the Alert table (Number, AlertLevel), which the call
''' queries join on Call.Number. As in Call and Recording, a buddy goes to the master through the
''' remote client data connection and does not touch the local database.
''' </summary>
Public NotInheritable Class Alert

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Adds the number or changes its level. None removes the number, so GetAll lists only
    ''' numbers that carry a warning or a ban.
    ''' </summary>
    Public Shared Sub UpdateAlertLevel(ByVal number As String, ByVal level As PhonecallRecord.AlertType)
        If Globals.IsBuddy Then
            CoreDataProvider.CoreClientDataConnection.CoreClientData.UpdateAlertLevel(number, level)
            Exit Sub
        End If
        Using command As New KiteCommandProvider("DELETE FROM Alert WHERE [Number]=@number")
            command.CommandTimeout = 1
            command.AddParameter("@number", number)
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
        If level = PhonecallRecord.AlertType.None Then Exit Sub
        Using command As New KiteCommandProvider("INSERT INTO Alert([Number], AlertLevel) VALUES(@number, @alertLevel)")
            command.CommandTimeout = 1
            command.AddParameter("@number", number)
            command.AddParameter("@alertLevel", CInt(level))
            CoreDataProvider.Instance.Execute(command.Instance)
        End Using
    End Sub

    ''' <summary>
    ''' Every number with its level, ordered by number.
    ''' </summary>
    Public Shared Function GetAll() As DataTable
        If Globals.IsBuddy Then
            Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetAllAlerts()
        End If
        Using command As New KiteCommandProvider("SELECT [Number], AlertLevel FROM Alert ORDER BY [Number]")
            Return CoreDataProvider.Instance.GetDataTable(command.Instance)
        End Using
    End Function

    ''' <summary>
    ''' The first top rows of GetAll; zero or less returns them all. The table is small, so the
    ''' rows are cut here rather than by a TOP clause.
    ''' </summary>
    Public Shared Function GetTop(ByVal top As Long) As DataTable
        Dim table As DataTable = GetAll()
        While top > 0 AndAlso table.Rows.Count > top
            table.Rows.RemoveAt(table.Rows.Count - 1)
        End While
        Return table
    End Function

End Class
End Namespace
