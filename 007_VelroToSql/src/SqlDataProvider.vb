Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Globalization
Imports VelroTo.Common

''' <summary>
''' Both constructors call LicenseManager.Validate, which throws LicenseException when
''' BBLicenseProvider grants no licence, so no instance is created without one.
''' </summary>
<LicenseProvider(GetType(BBLicenseProvider))> _
Public Class SqlDataProvider

    Private Const strEllipsis As String = "…"
    Protected m_ConnectionString As SqlConnectionString
    Private _OverrideCommandTimeout As Nullable(Of Integer)
    Private m_Log As SwitchLog = New SwitchLog("Sql", "Sql", TraceLevel.Info, Log.Instance)

    ''' <summary>
    ''' parameterless constructor for use by licencing provider
    ''' </summary>
    <Obsolete("Only for use by license provider")> _
    Public Sub New()
        System.ComponentModel.LicenseManager.Validate(GetType(SqlDataProvider))
    End Sub

    ''' <summary>
    ''' Initialise the data access class.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)
        System.ComponentModel.LicenseManager.Validate(GetType(SqlDataProvider))
        Me.m_ConnectionString = New SqlConnectionString(connectionString)
    End Sub

    Public ReadOnly Property ConnectionString() As SqlConnectionString
        Get
            Return Me.m_ConnectionString
        End Get
    End Property

    Public Property OverrideCommandTimeout() As Nullable(Of Integer)
        Get
            Return _OverrideCommandTimeout
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _OverrideCommandTimeout = value
        End Set
    End Property

    Private Sub SetTimeout(ByVal cmd As SqlCommand)
        ' 30 is the SqlCommand default. A command given any other timeout keeps it, and only
        ' one still at 30 receives OverrideCommandTimeout. A timeout deliberately set to 30 is
        ' replaced too.
        If Not cmd.CommandTimeout = 30 Then Return
        If Not Me.OverrideCommandTimeout.HasValue Then Return
        cmd.CommandTimeout = Me.OverrideCommandTimeout.Value
    End Sub


    Public Function GetDataRow(ByVal cmd As SqlCommand) As DataRow

        If cmd Is Nothing Then Throw New ArgumentNullException("cmd")

        Dim dt As DataTable = Me.GetDataTable(cmd)

        ' dt is set here because LogError always rethrows, so a failed query never reaches
        ' this check. Zero rows gives Nothing, and more than one throws rather than picking
        ' the first.
        If dt.Rows.Count > 1 Then
            Throw New InvalidConstraintException("More than 1 row returned - only 1 row expected")
        ElseIf dt.Rows.Count = 1 Then
            Return dt.Rows(0)
        Else
            Return Nothing
        End If

    End Function

    Public Function GetDataTable(ByVal cmd As SqlCommand) As DataTable

        If cmd Is Nothing Then Throw New ArgumentNullException("cmd")

        ' Initialise execution timer & flag
        Dim startTime As Date = Now
        ' A new connection is opened for each call and disposed on exit. cmd.Connection is
        ' reassigned every time, so the same command can be passed in again.
        Using conn As SqlConnection = New SqlConnection(Me.ConnectionString.ConnectionString)
            conn.Open()
            Dim timeToConnect As TimeSpan = Now - startTime
            cmd.Connection = conn
            SetTimeout(cmd)

            Dim da As SqlDataAdapter
            Dim ds As DataTable = New DataTable
            ds.Locale = CultureInfo.InvariantCulture     ' Avoid String.Compare culture inconsistencies in filtering, sorting and searching
            da = New SqlDataAdapter(cmd)
            Try
                da.Fill(ds)
            Catch ex As Exception
                LogError(cmd, ex)
            Finally
                Dim timeToFill As TimeSpan = Now - startTime
                ' Warns when elapsed time, including opening the connection, exceeds a third
                ' of the command timeout. With the default 30 seconds that is anything over 10
                ' seconds.
                If timeToFill.TotalSeconds > cmd.CommandTimeout / 3 Then
                    If Log.Instance Is Nothing Then
                        ' Do NOT log anything
                    Else
                        Log.General.WriteWarning("Excessive query execution time ({0} sec inc {1} sec connection time) for query {2}", timeToFill.TotalSeconds, timeToConnect.TotalSeconds, cmd.CommandText)
                    End If
                End If
                LogExecutionTime(cmd, timeToFill)
            End Try

            Return ds
        End Using

    End Function

    ''' <summary>
    ''' Execute SQL which does not return a result.
    ''' Overload for SQL updates.
    ''' </summary>
    Public Function Execute(ByVal cmd As SqlCommand) As Integer

        If cmd Is Nothing Then Throw New ArgumentNullException("cmd")

        ' Initialise execution timer & flag
        Dim startTime As Date = Now
        Using conn As SqlConnection = New SqlConnection(Me.ConnectionString.ConnectionString)
            conn.Open()
            Dim timeToConnect As TimeSpan = Now - startTime
            cmd.Connection = conn
            SetTimeout(cmd)

            ' Errors go through LogError, which rethrows, so the timing and slow-query warning
            ' in Finally run on both success and failure.
            Try
                Return cmd.ExecuteNonQuery
            Catch ex As Exception
                LogError(cmd, ex)
            Finally
                Dim timeToExec As TimeSpan = Now - startTime
                If timeToExec.TotalSeconds > cmd.CommandTimeout / 3 Then
                    If Log.Instance Is Nothing Then Else Log.General.WriteWarning("Excessive query execution time ({0} sec inc {1} sec connection time) for query {2}", timeToExec.TotalSeconds, timeToConnect.TotalSeconds, cmd.CommandText)
                End If
                LogExecutionTime(cmd, timeToExec)

            End Try

            Return cmd.ExecuteNonQuery
        End Using

    End Function

    ''' <summary>
    ''' Execute SQL which inserts a row to a table except that the IDENTITY identifier is also returned.
    ''' If this is used for anything other than inserting rows out may be the result.
    ''' </summary>
    Public Function ExecuteIdentityInsert(ByVal cmd As SqlCommand) As Integer

        If cmd Is Nothing Then Throw New ArgumentNullException("cmd")

        ' Initialise execution timer & flag
        Dim startTime As Date = Now
        Using conn As SqlConnection = New SqlConnection(Me.ConnectionString.ConnectionString)
            conn.Open()
            Dim timeToConnect As TimeSpan = Now - startTime
            cmd.Connection = conn
            SetTimeout(cmd)

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                LogError(cmd, ex)
            Finally
                Dim timeToExec As TimeSpan = Now - startTime
                If timeToExec.TotalSeconds > cmd.CommandTimeout / 3 Then
                    If Log.Instance Is Nothing Then Else Log.General.WriteWarning("Excessive query execution time ({0} sec inc {1} sec connection time) for query {2}", timeToExec.TotalSeconds, timeToConnect.TotalSeconds, cmd.CommandText)
                End If
                LogExecutionTime(cmd, timeToExec)
            End Try

            ' @@IDENTITY is scoped to the session, so it must run on the same open connection
            ' as the insert and before the Using block closes it. The numeric result is
            ' narrowed to Integer.
            Using cmdIdentity As SqlCommand = New SqlCommand("SELECT @@IDENTITY", conn)
                Return CType(cmdIdentity.ExecuteScalar, Integer)
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Execute SQL which is meant to return a single value
    ''' </summary>
    Public Function ExecuteScalar(ByVal cmd As SqlCommand) As Object

        If cmd Is Nothing Then Throw New ArgumentNullException("cmd")

        ' Initialise execution timer & flag
        Dim startTime As Date = Now
        Dim result As Object = New Object
        Using conn As SqlConnection = New SqlConnection(Me.ConnectionString.ConnectionString)
            conn.Open()
            cmd.Connection = conn
            SetTimeout(cmd)

            Try
                result = cmd.ExecuteScalar()
            Catch ex As Exception
                LogError(cmd, ex)
            Finally
                LogExecutionTime(cmd, Now - startTime)
            End Try
            Return result
        End Using

    End Function

    ''' <summary>
    ''' Format a Sql field so that potential DBNull values to null strings
    ''' </summary>
    Public Shared Function FormatNullString(ByVal field As Object, ByVal format As String) As String
        If IsDBNull(field) Then Return ""
        ' The value keeps its type when formatted, so numeric or date format specifiers such
        ' as {0:N2} apply along with the placeholder position and alignment.
        Return String.Format(format, field)
    End Function


    ''' <summary>
    ''' Format a Sql field so that potential DBNull values to null strings
    ''' </summary>
    Public Shared Function GetNullString(ByVal field As Object) As String
        If IsDBNull(field) Then Return ""
        Return CStr(field)
    End Function

    Public Shared Function GetNullWebString(ByVal field As Object) As String
        Return GetNullWebString(field, "<BR>")
    End Function

    Public Shared Function ShortenNullWebString(ByVal field As Object, ByVal maxLength As Integer) As String
        Dim s As String = GetNullString(field)
        ' Length is measured before HTML encoding, so the text is cut before any entity or
        ' "<BR>" is added, e.g. "abcdefgh" with maxLength 5 gives "abcde…". A maxLength of 0 returns
        ' an empty string with no ellipsis.
        If maxLength = 0 Then Return ""
        If s.Length > maxLength Then Return GetNullWebString(s.Substring(0, maxLength), "<BR>") & strEllipsis
        Return GetNullWebString(field, "<BR>")
    End Function

    Public Shared Function GetNullWebString(ByVal field As Object, ByVal lineBreak As String) As String
        If IsDBNull(field) Then Return ""
        Dim result As String = CStr(field)

        ' Replace Usefull things
        result = result.Replace("&", "&amp;")
        ' The ampersand has to be replaced before these. Otherwise the '&' inside &quot;, &lt;
        ' and &gt; would be encoded again, e.g. "<" would end up as "&amp;lt;".
        result = result.Replace("""", "&quot;")
        result = result.Replace("<", "&lt;")
        result = result.Replace(">", "&gt;")
        ' Only CR LF pairs are replaced, and a lone CR or LF is left as it is. This runs after
        ' "<" is encoded, so the inserted lineBreak markup stays unescaped.
        result = result.Replace(vbCrLf, lineBreak)

        Return result
    End Function

    Public Shared Function SqlNullStringParameter(ByVal name As String, ByVal value As String) As SqlParameter
        ' Both Nothing and the empty string become DBNull, so an empty string is never sent as
        ' a value.
        If System.String.IsNullOrEmpty(value) Then Return New SqlParameter(name, DBNull.Value) Else Return New SqlParameter(name, value)
    End Function

    ''' <summary>
    ''' Returns True if the given table name is present in the database
    ''' </summary>
    Public Function TableExists(ByVal tableName As String) As Boolean
        Using SqlCommand As SqlCommand = New SqlCommand("sp_tables")
            SqlCommand.CommandType = System.Data.CommandType.StoredProcedure
            SqlCommand.Parameters.Add(New SqlParameter("@TABLE_NAME", tableName))
            ' The type is passed with its own single quotes because sp_tables takes a quoted,
            ' comma-separated list of types.
            SqlCommand.Parameters.Add(New SqlParameter("@TABLE_TYPE", "'TABLE'"))
            ' This counts every row returned, so a name found in more than one schema also
            ' returns True.
            Return Me.GetDataTable(SqlCommand).Rows.Count > 0
        End Using
    End Function

    ''' <summary>
    ''' Used to detect changes in a record e.g. during a list form UI.BBlistForm.ItemUpdating() (prior 
    ''' to carrying out any update) to ensure the record has not been changed by other another  user 
    ''' since the form was originally loaded.
    ''' </summary>
    ''' <remarks>Any exceptions thrown by the IDictionary indexes are percolated to the caller.</remarks>
    Public Shared Function HasChanged(ByVal oldValues As IOrderedDictionary, ByVal newValues As IOrderedDictionary) As Boolean
        If oldValues Is Nothing Then Throw New ArgumentNullException("oldValues")
        If newValues Is Nothing Then Throw New ArgumentNullException("newValues")

        ' Differing counts are reported as a change without comparing any values.
        If Not oldValues.Count = newValues.Count Then Return True

        For Each key As Object In oldValues.Keys
            ' Does the key exist?
            If Not newValues.Contains(key) Then Return True

            ' Are the items different?
            Dim oldValue As Object = CType(oldValues, IDictionary)(key)
            Dim newValue As Object = CType(newValues, IDictionary)(key)
            If oldValue Is Nothing AndAlso Not newValue Is Nothing Then Return True
            If Not oldValue Is Nothing AndAlso newValue Is Nothing Then Return True
            If oldValue Is Nothing AndAlso newValue Is Nothing Then
            Else
                ' Values are compared by their ToString text, so 1 and "1" count as equal.
                ' DBNull and an empty string also count as equal, since DBNull's text is
                ' empty.
                If Not oldValue.ToString = newValue.ToString Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Log query execution time with trace level framework.
    ''' For debugging purposes only. Not synchronisation.
    ''' </summary>
    Private Sub LogExecutionTime(ByVal cmd As SqlCommand, ByVal execTime As TimeSpan)
        ' The parameter-substituted text is only built when verbose tracing is on, so normal
        ' runs skip that string work.
        If Not Log.Instance Is Nothing AndAlso m_Log.Level >= TraceLevel.Verbose Then
            m_Log.WriteVerbose($"Execute Sql Server cmd: {ReplaceParameters(cmd)}, Exec time: {execTime}")
        End If
    End Sub

    Private Function ReplaceParameters(ByVal cmd As SqlCommand) As String
        Dim result As String = cmd.CommandText
        For Each param As SqlParameter In cmd.Parameters
            ' Plain text substitution for the log only. The result is not escaped SQL, and
            ' DBNull values show as empty text.
            If param.Value Is Nothing Then result = result.Replace(param.ParameterName, "Nothing") Else result = result.Replace(param.ParameterName, param.Value.ToString)
        Next
        Return result
    End Function

    Private Sub LogError(ByVal cmd As SqlCommand, ByVal ex As Exception)
        m_Log.WriteError($"Error executing Sql '{ReplaceParameters(cmd)}': {ex.Message}")
        ' Always throws, keeping the original message and the original exception as
        ' InnerException. Code after a call to this in a Catch block never runs.
        Throw New Exception(ex.Message, ex)
    End Sub


End Class
