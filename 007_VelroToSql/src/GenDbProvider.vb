' Runs ADO.NET commands against OleDb or SQL Server, chosen by the provider type string given at
' construction, and opens a fresh connection for each call that is disposed when the call ends.
' Each execution method records the start time, applies the optional timeout override and runs the
' command. It logs the elapsed time at verbose level with parameter values substituted into the
' text, and sends any failure through LogException, which logs it and rethrows it wrapped. Most of
' them also warn when a call takes more than a third of the command timeout. Shared helpers turn
' DBNull into strings, HTML-encode text, build null-aware parameters and compare old and new value
' dictionaries.
Imports VelroTo.Common
Imports System.Collections.Specialized
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports System.ComponentModel

<LicenseProvider(GetType(BBLicenseProvider))> _
Public Class GenDbProvider

  ''' <summary>
  ''' Appended by ShortenNullWebString to mark a cut string.
  ''' </summary>
  Private Const trunc As String = "…"
  ''' <summary>
  ''' When the type string matches neither "OleDb" nor "SqlServer" this keeps the enum default,
  ''' OleDb.
  ''' </summary>
  Private ReadOnly _provType As DbProviderType
  Protected ReadOnly _connectionString As SqlConnectionString


#Region " Enums "

  Private Enum DbProviderType
    OleDb
    SqlServer
  End Enum

#End Region


#Region " Members / Constructors "

  ''' <summary>
  ''' Nothing leaves each command's own timeout alone.
  ''' </summary>
  Private _overrideCommandTimeout As Integer?

  ''' <summary>
  ''' LogTime writes to this log only when its level is at least Verbose.
  ''' </summary>
  Private ReadOnly _switchLog As New SwitchLog("Sql", "Sql", TraceLevel.Info, Log.Instance)

  ''' <summary> Only for use by license provider </summary>
  <Obsolete("Only for use by license provider")> _
  Public Sub New(ByVal provType As String)
    ' Only the provider type is recorded here; no connection string is set.
    If (provType = "OleDb") Then _provType = DbProviderType.OleDb
    If (provType = "SqlServer") Then _provType = DbProviderType.SqlServer
  End Sub

  Public Sub New(ByVal connectionString As String, ByVal provType As String)
    _connectionString = New SqlConnectionString(connectionString)
    If (provType = "OleDb") Then _provType = DbProviderType.OleDb
    If (provType = "SqlServer") Then _provType = DbProviderType.SqlServer
  End Sub

  Public ReadOnly Property ConnectionString() As SqlConnectionString
    Get
      Return _connectionString
    End Get
  End Property

  ''' <summary>
  ''' The value reaches only commands whose timeout is still 30 seconds; see FixCommandTimeout.
  ''' </summary>
  Public Property OverrideCommandTimeout() As Integer?
    Get
      Return _overrideCommandTimeout
    End Get
    Set(ByVal value As Integer?)
      _overrideCommandTimeout = value
    End Set
  End Property

#End Region

#Region " Helper Methods "

  ''' <summary>
  ''' The cast throws InvalidCastException if the command type does not match the provider, for
  ''' example a SqlCommand on an OleDb instance.
  ''' </summary>
  Private Function GetDataAdapter(ByVal cmd As DbCommand) As DbDataAdapter
    If _provType = DbProviderType.OleDb Then
      Return New OleDbDataAdapter(CType(cmd, OleDbCommand))
    ElseIf _provType = DbProviderType.SqlServer Then
      Return New SqlDataAdapter(CType(cmd, SqlCommand))
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Builds a new, unopened connection each call; the caller owns it and disposes it.
  ''' </summary>
  Private Function GetConnection() As DbConnection
    If _provType = DbProviderType.OleDb Then
      Return New OleDbConnection(ConnectionString.ConnectionString)
    ElseIf _provType = DbProviderType.SqlServer Then
      Return New SqlConnection(ConnectionString.ConnectionString)
    Else
      Return Nothing
    End If
  End Function


  ''' <summary>
  ''' 30 seconds is the ADO.NET default, so only untouched commands are changed: with an override of
  ''' 120, a command at 30 becomes 120 and one set to 60 stays 60.
  ''' </summary>
  Private Sub FixCommandTimeout(ByVal cmd As DbCommand)
    If (cmd.CommandTimeout = 30) Then
      Dim timeout As Integer? = OverrideCommandTimeout
      If timeout.HasValue Then
        cmd.CommandTimeout = OverrideCommandTimeout.Value
      End If
    End If
  End Sub

#End Region


#Region " GetDataRow "

  ''' <summary>
  ''' Returns Nothing for zero rows and the row for exactly one. More than one row throws, so
  ''' callers can rely on a single match.
  ''' </summary>
  Public Function GetDataRow(ByVal cmd As DbCommand) As DataRow
    If cmd Is Nothing Then
      Throw New ArgumentNullException("cmd")
    End If

    Dim dt As DataTable = Me.GetDataTable(cmd)


    If (dt.Rows.Count > 1) Then
      Throw New InvalidConstraintException("More than 1 row returned - only 1 row expected")
    End If

    If (dt.Rows.Count = 1) Then
      Return dt.Rows(0)
    Else
      Return Nothing
    End If

  End Function

#End Region

#Region " SqlClient "

  ''' <summary>
  ''' The connection is not opened here. DataAdapter.Fill opens a closed connection and closes it
  ''' again, so connTime covers only creating the connection object.
  ''' </summary>
  Public Function SqlClient(ByVal cmd As DbCommand) As DataTable
    If cmd Is Nothing Then
      Throw New ArgumentNullException("cmd")
    End If

    Dim startTime As DateTime = Now
    Dim connection As DbConnection = GetConnection()
    Dim connTime, timeTaken As TimeSpan

    Using connection

      connTime = Now - startTime
      cmd.Connection = connection

      FixCommandTimeout(cmd)

      Dim dt As New DataTable()
      ' With the invariant culture, culture-sensitive operations on the table do not depend on the
      ' current thread's culture.
      dt.Locale = CultureInfo.InvariantCulture
      Try
        Dim da As DbDataAdapter = Me.GetDataAdapter(cmd)
        da.Fill(dt)
      Catch ex As Exception
        ' LogException always throws, so after a failure the table is never returned. The Finally
        ' block still logs the timing.
        LogException(cmd, ex)
      Finally
        timeTaken = Now - startTime

        ' With the default 30-second timeout this warns above 10 seconds. A timeout of 0 gives a
        ' threshold of 0, so any measurable duration warns.
        If (timeTaken.TotalSeconds > (cmd.CommandTimeout / 3)) Then
          ' Log.General is used only once a log instance exists.
          If Log.Instance IsNot Nothing Then
            Log.General.WriteWarning("Excessive query execution time ({0} sec inc {1} sec connection time) for query {2}", _
                                     timeTaken.TotalSeconds, _
                                     connTime.TotalSeconds, _
                                     cmd.CommandText)
          End If
        End If

        LogTime(cmd, timeTaken)
      End Try
      Return dt
    End Using

  End Function

#End Region

#Region "GetDataTable"

  ''' <summary> Execute the command for us </summary>
  Public Function GetDataTable(ByVal cmd As DbCommand) As DataTable
    If cmd Is Nothing Then
      Throw New ArgumentNullException("cmd")
    End If

    Dim startTime As DateTime = Now


    Dim connection As DbConnection = GetConnection()
    Using connection
      ' Opened explicitly so that connTime includes the open. Fill leaves an already open
      ' connection open, and the Using closes it.
      connection.Open()
      Dim connTime As TimeSpan = Now - startTime
      cmd.Connection = connection

      FixCommandTimeout(cmd)

      Dim dt As New DataTable()
      dt.Locale = CultureInfo.InvariantCulture
      Dim da As DbDataAdapter = Me.GetDataAdapter(cmd)
      Try
        da.Fill(dt)
      Catch ex As Exception
        LogException(cmd, ex)
      Finally
        Dim timeTaken As TimeSpan = Now - startTime

        If (timeTaken.TotalSeconds > (cmd.CommandTimeout / 3)) Then
          If Log.Instance IsNot Nothing Then
            Log.General.WriteWarning("Excessive query execution time ({0} sec inc {1} sec connection time) for query {2}", _
                                     timeTaken.TotalSeconds, _
                                     connTime.TotalSeconds, _
                                     cmd.CommandText)
          End If
        End If

        LogTime(cmd, timeTaken)
      End Try
      ' Returning inside Using still disposes the connection after the table is filled.
      Return dt
    End Using


  End Function

#End Region

#Region " Execute "

  ''' <summary>
  ''' Returns the affected-row count reported by ExecuteNonQuery.
  ''' </summary>
  Public Function Execute(ByVal cmd As DbCommand) As Integer
    If cmd Is Nothing Then
      Throw New ArgumentNullException("cmd")
    End If

    Dim startTime As DateTime = Now


    Dim connection As DbConnection = GetConnection()
    Using connection
      connection.Open()
      Dim connTime As TimeSpan = Now - startTime
      cmd.Connection = connection

      FixCommandTimeout(cmd)

      Dim ret As Integer
      Try
        ret = cmd.ExecuteNonQuery()
      Catch ex As Exception
        LogException(cmd, ex)
      Finally
        Dim timeTaken As TimeSpan = Now - startTime

        If (timeTaken.TotalSeconds > (cmd.CommandTimeout / 3)) Then
          If Log.Instance IsNot Nothing Then
            Log.General.WriteWarning("Excessive query execution time ({0} sec inc {1} sec connection time) for query {2}", _
                                     timeTaken.TotalSeconds, _
                                     connTime.TotalSeconds, _
                                     cmd.CommandText)
          End If
        End If

        LogTime(cmd, timeTaken)
      End Try
      ' ret is returned only after success, because any failure is rethrown through LogException.
      Return ret
    End Using

  End Function

  ''' <summary>
  ''' Runs the insert, then reads the identity on the same open connection and returns it as an
  ''' Integer.
  ''' </summary>
  Public Function ExecuteIdentityInsert(ByVal cmd As DbCommand) As Integer
    If cmd Is Nothing Then
      Throw New ArgumentNullException("cmd")
    End If

    Dim startTime As DateTime = Now


    Dim connection As DbConnection = GetConnection()
    Using connection
      connection.Open()
      Dim connTime As TimeSpan = Now - startTime
      cmd.Connection = connection

      FixCommandTimeout(cmd)

      Try
        cmd.ExecuteNonQuery()
      Catch ex As Exception
        LogException(cmd, ex)
      Finally
        Dim timeTaken As TimeSpan = Now - startTime

        If (timeTaken.TotalSeconds > (cmd.CommandTimeout / 3)) Then
          If Log.Instance IsNot Nothing Then
            Log.General.WriteWarning("Excessive query execution time ({0} sec inc {1} sec connection time) for query {2}", _
                                     timeTaken.TotalSeconds, _
                                     connTime.TotalSeconds, _
                                     cmd.CommandText)
          End If
        End If

        LogTime(cmd, timeTaken)
      End Try

      ' Get the identity back
      Using cmd2 As DbCommand = connection.CreateCommand()
        ' CInt throws if the scalar is DBNull, which happens when the connection has produced no
        ' identity value.
        cmd2.CommandText = "SELECT @@IDENTITY"
        ' @@IDENTITY is scoped to the connection, so it must be read on the same open connection
        ' before the Using closes it.
        Return CInt(cmd2.ExecuteScalar())
      End Using

    End Using

  End Function

#End Region

#Region " ExecuteScalar "

  ''' <summary>
  ''' Returns the first column of the first row, Nothing when there are no rows, or DBNull when that
  ''' value is null.
  ''' </summary>
  Public Function ExecuteScalar(ByVal cmd As DbCommand) As Object
    If cmd Is Nothing Then
      Throw New ArgumentNullException("cmd")
    End If

    Dim startTime As DateTime = Now

    Dim result As Object = New Object
    Dim connection As DbConnection = GetConnection()
    Using connection
      connection.Open()
      cmd.Connection = connection

      FixCommandTimeout(cmd)

      Try
        result = cmd.ExecuteScalar()
      Catch ex As Exception
        LogException(cmd, ex)
      Finally
        ' Unlike the other execution methods, only the timing is logged here; there is no
        ' slow-query warning.
        LogTime(cmd, Now - startTime)
      End Try
      Return result
    End Using

  End Function

#End Region

#Region " GetNullString "

  Public Shared Function FormatNullString(ByVal field As Object, ByVal format As String) As String
    If IsDBNull(field) Then
      ' set the field to null string
      Return ""
    Else
      ' The field keeps its type, so numeric format specifiers apply. For example, "{0:N2}"
      ' with 3.5 gives "3.50".
      Return String.Format(format, field)
    End If
  End Function

  Public Shared Function GetNullString(ByVal field As Object) As String
    If IsDBNull(field) Then
      ' set the field to null string
      Return ""
    Else
      ' CType converts non-string values too, so a boxed 42 becomes "42".
      Return CType(field, String)
    End If
  End Function

#End Region

#Region " GetNullWebString "

  Public Shared Function GetNullWebString(ByVal field As Object) As String
    ' Uses "<BR>" as the default line break.
    Return GetNullWebString(field, "<BR>")
  End Function

  Public Shared Function ShortenNullWebString(ByVal field As Object, ByVal maxLength As Integer) As String
    Dim s As String = GetNullString(field)
    ' Length is measured before HTML encoding, so the cut never splits an entity or "<BR>".
    ' Zero returns an empty string rather than an ellipsis alone.
    If (maxLength = 0) Then
      Return ""
    ElseIf (s.Length > maxLength) Then
      ' For example, "Hello world" with maxLength 5 gives "Hello…".
      Return GetNullWebString(s.Substring(0, maxLength), "<BR>") & trunc
    Else
      Return GetNullWebString(field, "<BR>")
    End If
  End Function

  ''' <summary>
  ''' DBNull gives "". Otherwise the text is HTML-encoded and each CR LF pair becomes lineBreak.
  ''' </summary>
  Public Shared Function GetNullWebString(ByVal field As Object, ByVal lineBreak As String) As String
    If IsDBNull(field) Then
      ' set the field to null string
      Return ""
    Else
      Dim s As String = CType(field, String)
      ' "&" is replaced first so entities added later are not escaped again; otherwise "<" would
      ' end up as "&amp;lt;".
      s = s.Replace("&", "&amp;")
      s = s.Replace("""", "&quot;")
      s = s.Replace("<", "&lt;")
      s = s.Replace(">", "&gt;")
      ' Runs after encoding so the line-break markup is not escaped. A lone LF without CR is left
      ' as is.
      s = s.Replace(vbCrLf, lineBreak)
      Return s
    End If
  End Function

#End Region


#Region " SqlNullStringParameter "

  ''' <remarks>
  ''' There seems to be a bug in the DbDataSource which complains if you use DbNullString.Value 
  ''' as the argument.  Must pass necessary types depending on provider (OleDb or SqlClient)
  ''' </remarks>
  Public Shared Function SqlNullStringParameter(ByVal name As String, ByVal value As String, ByVal provType As String) As DbParameter
    ' Nothing and "" both become DBNull. Any provType other than "OleDb" produces a SqlParameter.
    If String.IsNullOrEmpty(value) Then
      If (provType = "OleDb") Then
        Return New OleDbParameter(name, DBNull.Value)
      Else
        Return New SqlParameter(name, DBNull.Value)
      End If
    Else
      If (provType = "OleDb") Then
        Return New OleDbParameter(name, value)
      Else
        Return New SqlParameter(name, value)
      End If
    End If

  End Function

#End Region

#Region "TableExists"
  Public Function TableExists(ByVal tableName As String) As Boolean
    Dim conn As DbConnection = GetConnection()
    If Not conn Is Nothing Then
      Using conn
        conn.Open()
        ' Four restriction slots (catalog, schema, table, type); only the table name is set, and
        ' empty slots do not filter.
        Dim restrictions(3) As String
        restrictions(2) = tableName
        Dim tableSchema As DataTable = conn.GetSchema("Tables", restrictions)
        ' True if any schema holds a table with this name.
        Return tableSchema.Rows.Count > 0
      End Using
    Else
      ' Raised when GetConnection returns Nothing for the provider type.
      Throw New ArgumentOutOfRangeException("Unknown database type")
    End If
  End Function
#End Region


#Region " HasChanged "

  ''' <summary>
  ''' Checks in order: entry counts, then each old key present in the new values, then null
  ''' mismatches, then ToString text. An Integer 1 and a String "1" count as unchanged.
  ''' </summary>
  Public Shared Function HasChanged(ByVal oldValues As IOrderedDictionary, ByVal newValues As IOrderedDictionary) As Boolean
    If oldValues Is Nothing Then
      Throw New ArgumentNullException("oldValues")
    End If
    If newValues Is Nothing Then
      Throw New ArgumentNullException("newValues")
    End If

    If oldValues.Count <> newValues.Count Then
      Return True
    End If

    For Each key As Object In oldValues.Keys
      If (newValues.Contains(key) = False) Then
        Return True
      End If

      ' Casting to IDictionary forces lookup by key. IOrderedDictionary's Integer indexer would
      ' otherwise read by position when the key is an Integer.
      Dim oldValue As Object = DirectCast(oldValues, IDictionary)(key)
      Dim newValue As Object = DirectCast(newValues, IDictionary)(key)

      If oldValue Is Nothing AndAlso newValue IsNot Nothing Then
        Return True
      End If
      If oldValue IsNot Nothing AndAlso newValue Is Nothing Then
        Return True
      End If

      If (oldValue Is Nothing) AndAlso (newValue Is Nothing) Then
        ' Both equal nothing - no change
      ElseIf oldValue.ToString() <> newValue.ToString() Then
        Return True
      End If

    Next

    Return False
  End Function

#End Region

#Region " LogTime "
  Private Sub LogTime(ByVal cmd As DbCommand, ByVal execTime As TimeSpan)
    If (Not Log.Instance Is Nothing) AndAlso _switchLog.Level >= TraceLevel.Verbose Then
      If _provType = DbProviderType.OleDb Then
        ' The cast matches the provider type, which is the same cast GetDataAdapter makes.
        _switchLog.WriteVerbose(String.Format("Execute Ole Db cmd: {0}, Exec time: {1}", GetCommandText(CType(cmd, OleDbCommand)), execTime))
      Else
        _switchLog.WriteVerbose(String.Format("Execute Sql Server cmd: {0}, Exec time: {1}", GetCommandText(CType(cmd, SqlCommand)), execTime))
      End If
    End If
  End Sub
  Private Function GetCommandText(ByVal cmd As DbCommand) As String
    Dim s As String = cmd.CommandText
    For Each p As DbParameter In cmd.Parameters
      s = s.Replace(p.ParameterName, p.Value.ToString())
    Next
    Return s
  End Function
#End Region


  ''' <summary>
  ''' Always throws. Callers see a plain Exception with the original message, and the provider
  ''' exception is kept as InnerException.
  ''' </summary>
  Private Sub LogException(ByVal cmd As DbCommand, ByVal ex As Exception)
    _switchLog.WriteError(String.Format("Error executing Sql '{0}': {1}", GetCommandText(cmd), ex.Message))

    Throw New Exception(ex.Message, ex)
  End Sub


End Class
