' Reads and writes rows of the Directory table, whose entries are grouped by directoryGroup and
' scoped by soloGroup. Most methods first check Globals.IsBuddy and, when it is set, pass the call
' unchanged to CoreDataProvider.CoreClientDataConnection.CoreClientData instead of touching the
' database. Otherwise each method builds a parameterized KiteCommandProvider inside a Using block
' and runs its Instance through CoreDataProvider.Instance, so the command is disposed as soon as
' the result is read. GetAll, GetTop and both GetDirectoryRecordAsDT overloads have no IsBuddy
' branch and always query the local database.
#Region " Imports "


#End Region

Namespace Data

''' <summary>
''' Holds only Shared members, and the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class Directory

	Private Sub New()
	End Sub

	''' <summary>
	''' Passing -1 leaves out the TOP clause, so every row of the table is returned.
	''' </summary>
	Public Shared Function GetAll() As DataTable
		Return GetTop(-1)
	End Function

	''' <summary>
	''' Builds the row limit into the SQL text. GetTop(5) gives "SELECT TOP 5 * FROM Directory",
	''' while any value of zero or below replaces the placeholder with nothing and selects all rows.
	''' </summary>
	Public Shared Function GetTop(ByVal top As Long) As DataTable
		Dim sql As String = "SELECT {0} * FROM Directory"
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
	''' Lists one directory group for the current data group, sorted by name. maxRows is joined into
	''' the text rather than bound as a parameter, so 50 yields "SELECT TOP 50 ...". The two
	''' parameters are added in the order their placeholders appear, which the OleDb provider needs
	''' because it binds by position.
	''' </summary>
	Public Shared Function GetDirectory(ByVal directoryGroup As String, ByVal maxRows As Integer) As DataTable
		If Globals.IsBuddy Then
			Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetDirectory(directoryGroup, maxRows)
		Else
			Dim result As DataTable
			Using command As New KiteCommandProvider("SELECT TOP " & maxRows.ToString & " * FROM [Directory] WHERE directoryGroup=@directoryGroup AND soloGroup=@soloGroup ORDER BY [name]")
				command.AddParameter("@directoryGroup", directoryGroup)
				command.AddParameter("@soloGroup", CoreDataProvider.DataGroup)
				result = CoreDataProvider.Instance.GetDataTable(command.Instance)
			End Using
			Return result
		End If
	End Function

	''' <summary>
	''' Looks up one entry by its key. Unlike the listing queries, this lookup does not filter on
	''' soloGroup.
	''' </summary>
	Public Shared Function GetDirectoryRecord(ByVal entryGuid As Guid) As DataRow
		Dim result As DataRow = Nothing

		If Globals.IsBuddy Then
			' The remote call returns a table, and its first row is taken. A null or empty table
			' leaves the result as Nothing.
			Dim resultTable As DataTable = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetDirectoryRecordRemote(entryGuid)
			If Not resultTable Is Nothing AndAlso resultTable.Rows.Count > 0 Then
				result = resultTable.Rows(0)
			End If

		Else
			Using command As New KiteCommandProvider("SELECT * FROM Directory WHERE entryGuid=@entryGuid")
				command.AddParameter("@entryGuid", entryGuid)
				result = CoreDataProvider.Instance.GetDataRow(command.Instance)
			End Using

		End If
		Return result
	End Function

	''' <summary>
	''' Looks up an entry by number. Because TOP 1 has no ORDER BY, the database decides which row
	''' comes back when several entries share a number.
	''' </summary>
	Public Shared Function GetDirectoryRecord(ByVal number As String) As DataRow
		Dim result As DataRow = Nothing
		If Globals.IsBuddy Then
			Dim resultTable As DataTable = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetDirectoryRecordRemote(number)
			If Not resultTable Is Nothing AndAlso resultTable.Rows.Count > 0 Then
				result = resultTable.Rows(0)
			End If

		Else
			Using command As New KiteCommandProvider("SELECT TOP 1 * FROM Directory WHERE [number]=@number")
				command.AddParameter("@number", number)
				result = CoreDataProvider.Instance.GetDataRow(command.Instance)
			End Using
		End If
		Return result
	End Function

	''' <summary>
	''' Runs the same query as GetDirectoryRecord but returns the whole table, always from the local
	''' database regardless of IsBuddy.
	''' </summary>
	Public Shared Function GetDirectoryRecordAsDT(ByVal entryGuid As Guid) As DataTable
		Dim result As DataTable
		Using command As New KiteCommandProvider("SELECT * FROM Directory WHERE entryGuid=@entryGuid")
			command.AddParameter("@entryGuid", entryGuid)
			result = CoreDataProvider.Instance.GetDataTable(command.Instance)
		End Using
		Return result
	End Function

	Public Shared Function GetDirectoryRecordAsDT(ByVal number As String) As DataTable
		Dim result As DataTable
		Using command As New KiteCommandProvider("SELECT TOP 1 * FROM Directory WHERE [number]=@number")
			command.AddParameter("@number", number)
			result = CoreDataProvider.Instance.GetDataTable(command.Instance)
		End Using
		Return result
	End Function

	''' <summary>
	''' Returns each distinct directoryGroup of the current data group once, in alphabetical order.
	''' These are the group names that GetDirectory accepts.
	''' </summary>
	Public Shared Function GetDirectories() As DataTable
		If Globals.IsBuddy Then
			Return CoreDataProvider.CoreClientDataConnection.CoreClientData.GetDirectories()
		Else
			Dim result As DataTable
			Using command As New KiteCommandProvider("SELECT DISTINCT directoryGroup FROM Directory WHERE soloGroup=@soloGroup ORDER BY directoryGroup")
				command.AddParameter("@soloGroup", CoreDataProvider.DataGroup)
				result = CoreDataProvider.Instance.GetDataTable(command.Instance)
			End Using
			Return result
		End If
	End Function

	''' <summary>
	''' The key is generated here, before the insert, so the caller gets it back without a second
	''' query. soloGroup is stamped from CoreDataProvider.DataGroup, which ties the new entry to the
	''' current data group.
	''' </summary>
	Public Shared Function CreateDirectoryRecord(ByVal number As String, ByVal name As String, ByVal location As String, ByVal notes As String, ByVal directoryGroup As String) As Guid
		If Globals.IsBuddy Then
			Return CoreDataProvider.CoreClientDataConnection.CoreClientData.CreateDirectoryRecord(number, name, location, notes, directoryGroup)
		Else

			Dim result As Guid
			Using command As New KiteCommandProvider("INSERT INTO Directory(EntryGuid, [Number],[name],location,notes,directoryGroup,soloGroup) VALUES(@EntryGuid,@Number,@name,@location,@notes,@directoryGroup,@soloGroup)")
				' CommandTimeout is in seconds, so the insert is given one second before the
				' provider reports a timeout. Update and delete below use the same limit.
				command.CommandTimeout = 1
				Dim newEntryGuid As Guid = System.Guid.NewGuid()
				command.AddParameter("@EntryGuid", newEntryGuid)
				command.AddParameter("@Number", number)
				command.AddParameter("@name", name)
				command.AddParameter("@location", location)
				command.AddParameter("@notes", notes)
				command.AddParameter("@directoryGroup", directoryGroup)
				command.AddParameter("@soloGroup", CoreDataProvider.DataGroup)
				CoreDataProvider.Instance.Execute(command.Instance)
				result = newEntryGuid
			End Using
			Return result
		End If
	End Function

	Public Shared Sub UpdateDirectoryRecord(ByVal EntryGuid As Guid, ByVal number As String, ByVal name As String, ByVal location As String, ByVal notes As String, ByVal directoryGroup As String)
		If Globals.IsBuddy Then
			CoreDataProvider.CoreClientDataConnection.CoreClientData.UpdateDirectoryRecord(EntryGuid, number, name, location, notes, directoryGroup)
		Else
			Using command As New KiteCommandProvider("UPDATE Directory SET [Number]=@Number,[name]=@name,location=@location,notes=@notes,directoryGroup=@directoryGroup WHERE EntryGuid=@EntryGuid")
				command.CommandTimeout = 1
				command.AddParameter("@Number", number)
				command.AddParameter("@name", name)
				command.AddParameter("@location", location)
				command.AddParameter("@notes", notes)
				command.AddParameter("@directoryGroup", directoryGroup)
				command.AddParameter("@EntryGuid", EntryGuid)
				CoreDataProvider.Instance.Execute(command.Instance)
			End Using
		End If
	End Sub

	''' <summary>
	''' Removes the entry with this key. A key that matches no row deletes nothing.
	''' </summary>
	Public Shared Sub DeleteDirectoryRecord(ByVal EntryGuid As Guid)
		If Globals.IsBuddy Then
			CoreDataProvider.CoreClientDataConnection.CoreClientData.DeleteDirectoryRecord(EntryGuid)
		Else
			Using command As New KiteCommandProvider("DELETE FROM Directory WHERE EntryGuid=@EntryGuid")
				command.CommandTimeout = 1
				command.AddParameter("@EntryGuid", EntryGuid)
				CoreDataProvider.Instance.Execute(command.Instance)
			End Using
		End If
	End Sub
End Class

End Namespace
