Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Collections.Generic
Imports System.Globalization

''' <summary>
''' Executes the various DDL statements in order to ensure that the SQL database contains
''' a particular DataSet format without removing any of the pre-existing tables or
''' constraints.</summary>
Public NotInheritable Class SqlTableSync
    Implements IDisposable

    ''' <summary>
    ''' Output progress string to the user
    ''' </summary>
    ''' <param name="progress">Progress information</param>
    Public Delegate Sub ProgressOutput(ByVal progress As String)

    Private _syncDataset As DataSet
    Private _outputProgress As ProgressOutput
    Private _cnxn As SqlConnection
    Private _sqlTransaction As SqlTransaction
    ''' <summary>
    ''' Seconds allowed for each DDL statement run through ExecuteSql; the existence queries
    ''' keep the command default.
    ''' </summary>
    Private _sqlTimeout As Integer = 30

    Public Sub New(ByVal syncDataset As DataSet, ByVal connectionString As String, ByVal progress As ProgressOutput)
        _syncDataset = syncDataset
        _outputProgress = progress
        _cnxn = New SqlConnection(connectionString)
    End Sub

    ''' <summary>
    ''' Carries out the table checking and required updating
    ''' </summary>
    Public Sub CheckTables()
        ' The connection stays open for the whole sync, and the Finally below closes it even
        ' when an exception escapes.
        _cnxn.Open()

        Try
            ' Every command issued during the sync is enlisted in this one transaction, so
            ' created tables and constraints commit together or not at all.
            _sqlTransaction = _cnxn.BeginTransaction()

            Try
                ' check all the tables, in order to generate the constraints at the end
                ' in a separate sequence
                Dim table As DataTable
                ' Every table is created before any constraint is added, so a foreign key
                ' never references a table that does not exist yet, whatever the table order
                ' in the DataSet.
                For Each table In _syncDataset.Tables
                    CheckTable(table)
                Next

                For Each table In _syncDataset.Tables
                    CheckConstraints(table)
                Next
                _sqlTransaction.Commit()

            Catch e As SqlTableSyncException
                ' Only SqlTableSyncException is caught, rolled back and rethrown here; any
                ' other exception propagates from this method without Commit.
                OutputProgress(e.ToString())
                Try
                    _sqlTransaction.Rollback()
                Catch se As SqlException
                    OutputProgress(se.ToString())
                End Try
                Throw
            End Try

            ' Cleared so that Dispose only touches a transaction left behind by an escaping
            ' exception.
            _sqlTransaction = Nothing
        Finally
            _cnxn.Close()
        End Try
    End Sub

    Private Sub CheckTable(ByVal table As DataTable)
        OutputProgress("Checking table {0}...", table.TableName)

        ' An existing table is never dropped or recreated; only its columns are passed on.
        If Not DoesTableExists(table.TableName) Then
            CreateTable(table)
        Else
            CheckColumns(table.Columns)
        End If
    End Sub

    Private Sub CreateTable(ByVal table As DataTable)
        OutputProgress("Creating table")

        Dim sql As New StringBuilder()

        ' create the table and column definitions
        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE TABLE [{0}]", table.TableName))
        sql.AppendLine("(")
        Dim column As DataColumn
        For Each column In table.Columns
            sql.Append(CreateColumnScript(column))
            sql.AppendLine(",")
        Next
        ' Drops the trailing "," plus the line ending left by AppendLine, e.g. "[Id] [int]
        ' NOT NULL,\r\n" becomes "[Id] [int] NOT NULL"; this assumes at least one column.
        sql.Remove(sql.Length - 1 - Environment.NewLine.Length, 1 + Environment.NewLine.Length)

        ' set up the primary key(s)
        If table.PrimaryKey.Length > 0 Then
            ' The separator removed above is restored only when a key clause follows.
            sql.AppendLine(",")
            sql.AppendFormat("CONSTRAINT [PK_{0}] PRIMARY KEY (", table.TableName)
            For Each column In table.PrimaryKey
                sql.AppendFormat(CultureInfo.InvariantCulture, "[{0}],", column.ColumnName)
            Next
            ' Removes the comma after the last key column, e.g. "[A],[B]," becomes "[A],[B]".
            sql.Remove(sql.Length - 1, 1)
            sql.AppendLine(")")
        End If
        sql.AppendLine(")")

        ' execute the SQL script
        ExecuteSql(sql.ToString())
    End Sub

    Private Shared Sub CheckColumns(ByVal columns As DataColumnCollection)
        Dim column As DataColumn
        For Each column In columns
            CheckColumn(column)
        Next
    End Sub

    Private Shared Sub CheckColumn(ByVal column As DataColumn)
    End Sub

    Private Sub CheckConstraints(ByVal table As DataTable)
        OutputProgress("Checking constraints for table {0}", table.TableName)

        Dim constraint As Constraint
        For Each constraint In table.Constraints
            Dim uniqueConstraint As UniqueConstraint = TryCast(constraint, UniqueConstraint)
            Dim foreignKeyConstraint As ForeignKeyConstraint = _
                    TryCast(constraint, ForeignKeyConstraint)

            If uniqueConstraint IsNot Nothing Then
                ' Matched by name only; the constraint's columns are not compared with the
                ' existing index.
                If Not DoesConstraintExist(constraint) Then
                    ' The primary key is already written as PK_ when the table is created, so
                    ' it is skipped here.
                    If Not uniqueConstraint.IsPrimaryKey Then
                        CreateUniqueConstraint(uniqueConstraint)
                    End If
                End If

            ElseIf foreignKeyConstraint IsNot Nothing Then
                If Not DoesForeignKeyExist(foreignKeyConstraint) Then
                    CreateForeignKeyConstraint(foreignKeyConstraint)
                End If

            Else
                ' Any other Constraint subtype stops the sync, and CheckTables then rolls back
                ' everything done so far.
                Throw New SqlTableSyncException(String.Format( _
                        CultureInfo.CurrentCulture, "Unknown contraint type {0}", _
                        constraint.ToString()))
            End If
        Next
    End Sub

    Private Sub CreateUniqueConstraint(ByVal constraint As UniqueConstraint)
        OutputProgress("Adding unique constraint {0}", constraint.ConstraintName)

        Dim sql As New StringBuilder()

        ' create the constraint name and unique definition
        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, _
                "ALTER TABLE [{0}] WITH CHECK ADD CONSTRAINT [{1}] ", _
                constraint.Table.TableName, constraint.ConstraintName))

        ' write out the unique columns
        sql.Append("UNIQUE(")
        Dim column As DataColumn
        For Each column In constraint.Columns
            sql.AppendFormat("[{0}],", column.ColumnName)
        Next
        sql.Remove(sql.Length - 1, 1)
        sql.AppendLine(")")

        ' execute the SQL script
        ExecuteSql(sql.ToString())
    End Sub

    Private Sub CreateForeignKeyConstraint(ByVal foreignKey As ForeignKeyConstraint)
        OutputProgress("Adding foreign key constraint {0}", foreignKey.ConstraintName)

        Dim sql As New StringBuilder()

        ' create the constraint name and foreign key definition
        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, _
                "ALTER TABLE [{0}] WITH CHECK ADD CONSTRAINT [{1}] ", _
                foreignKey.Table.TableName, foreignKey.ConstraintName))

        ' write out the foreign key table and columns
        sql.Append("FOREIGN KEY(")
        Dim column As DataColumn
        For Each column In foreignKey.Columns
            sql.AppendFormat("[{0}],", column.ColumnName)
        Next
        sql.Remove(sql.Length - 1, 1)
        sql.AppendLine(")")

        ' write out the primary key table and columns
        sql.AppendFormat("REFERENCES [{0}] (", foreignKey.RelatedTable.TableName)
        For Each column In foreignKey.RelatedColumns
            sql.AppendFormat("[{0}],", column.ColumnName)
        Next
        sql.Remove(sql.Length - 1, 1)
        sql.AppendLine(")")

        ' add in any foreign key constraints
        Select Case foreignKey.DeleteRule
            ' Rule.None adds no clause, so SQL Server applies its NO ACTION default.
            Case Rule.Cascade
                sql.AppendLine("ON DELETE CASCADE")
            Case Rule.SetDefault
                sql.AppendLine("ON DELETE SET DEFAULT")
            Case Rule.SetNull
                sql.AppendLine("ON DELETE SET NULL")
        End Select

        Select Case foreignKey.UpdateRule
            Case Rule.Cascade
                sql.AppendLine("ON UPDATE CASCADE")
            Case Rule.SetDefault
                sql.AppendLine("ON UPDATE SET DEFAULT")
            Case Rule.SetNull
                sql.AppendLine("ON UPDATE SET NULL")
        End Select

        ' execute the SQL script
        ExecuteSql(sql.ToString())
    End Sub

    Private Shared Function CreateColumnScript(ByVal column As DataColumn) As String
        Dim sql As New StringBuilder()

        ' write out column name
        sql.AppendFormat("[{0}] ", column.ColumnName)

        ' write out column type
        If column.DataType Is GetType(Integer) Then
            sql.Append("[int]")

        ElseIf column.DataType Is GetType(String) Then
            If column.MaxLength > 4000 OrElse column.MaxLength < 0 Then
                sql.Append("[ntext]")
            Else
                sql.AppendFormat("[nvarchar]({0})", column.MaxLength)
            End If

        ElseIf column.DataType Is GetType(Boolean) Then
            sql.Append("[bit]")

        ElseIf column.DataType Is GetType(Byte) Then
            sql.Append("[tinyint]")

        ElseIf column.DataType Is GetType(Short) Then
            sql.Append("[smallint]")

        ElseIf column.DataType Is GetType(Date) Then
            sql.Append("[datetime]")

        ElseIf column.DataType Is GetType(Decimal) Then
            ' Decimal becomes money, which keeps four decimal places.
            sql.Append("[money]")

        ElseIf column.DataType Is GetType(Long) Then
            sql.Append("[bigint]")

        Else
            Throw New SqlTableSyncException(String.Format( _
                    CultureInfo.CurrentCulture, "Column {0} has an unsupported type ({1})", _
                    column.ColumnName, column.DataType.ToString()))
        End If

        ' add in any auto-increment clause
        If column.AutoIncrement Then
            ' Seed 1 and step 1 give " IDENTITY (1,1)".
            sql.AppendFormat(" IDENTITY ({0},{1})", column.AutoIncrementSeed, _
                    column.AutoIncrementStep)
        ElseIf column.Unique Then
            sql.Append(" UNIQUE")
        End If

        ' write out the default value
        If Not IsDBNull(column.DefaultValue) Then
            ' A default of 0 gives " DEFAULT ((0))"; strings are quoted and booleans written
            ' as 1 or 0, other values place their own text between the parentheses.
            If TypeOf column.DefaultValue Is String Then
                sql.AppendFormat(" DEFAULT ('{0}')", CStr(column.DefaultValue).Replace("'", "''"))
            ElseIf TypeOf column.DefaultValue Is Boolean Then
                sql.AppendFormat(" DEFAULT (({0}))", IIf(CBool(column.DefaultValue), 1, 0))
            Else
                sql.AppendFormat(" DEFAULT (({0}))", column.DefaultValue)
            End If
        End If

        ' set the nullability of the column
        If column.AllowDBNull Then
            sql.Append(" NULL")
        Else
            sql.Append(" NOT NULL")
        End If

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Formats and then dispatches the progress info to the output events
    ''' </summary>
    ''' <param name="format">String format</param>
    ''' <param name="args">Format arguments</param>
    Private Sub OutputProgress(ByVal format As String, ByVal ParamArray args() As Object)
        ' Current culture is used because this text is meant for the user, not for SQL.
        OutputProgress(String.Format(CultureInfo.CurrentCulture(), format, args))
    End Sub

    ''' <summary>
    ''' Dispatches progress information
    ''' </summary>
    ''' <param name="progress">Progress information</param>
    Private Sub OutputProgress(ByVal progress As String)
        ' The progress delegate is optional; Nothing makes the sync silent.
        If _outputProgress IsNot Nothing Then
            _outputProgress(progress)
        End If
    End Sub

    ''' <summary>
    ''' Executes the specified SQL
    ''' </summary>
    ''' <param name="sql">SQL to be executed</param>
    Private Sub ExecuteSql(ByVal sql As String)
        ' Each statement is reported before it runs, so the last message shows the one that
        ' failed.
        OutputProgress("EXECUTING: " & vbCrLf & "<B>{0}</B>", sql)

        ' create command
        Dim sqlCommand As New SqlCommand(sql, _cnxn)
        Try
            ' A command on a connection with a pending local transaction must be given that
            ' transaction, otherwise SqlClient refuses to execute it.
            sqlCommand.Transaction = _sqlTransaction
            sqlCommand.CommandTimeout = _sqlTimeout

            ' create the table and columns
            sqlCommand.ExecuteNonQuery()
        Finally
            sqlCommand.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Determines whether the table already exists within the database
    ''' </summary>
    ''' <param name="tableName">The table name</param>
    Private Function DoesTableExists(ByVal tableName As String) As Boolean

        Dim sqlCommand As New SqlCommand("sp_tables")
        Try
            sqlCommand.Transaction = _sqlTransaction
            sqlCommand.Connection = _cnxn
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.Parameters.Add(New SqlParameter("@TABLE_NAME", tableName))
            sqlCommand.Parameters.Add(New SqlParameter("@TABLE_TYPE", "'TABLE'"))

            Dim sqlTable As New DataTable()
            sqlTable.Locale = CultureInfo.InvariantCulture
            Dim sqlAdapter As New SqlDataAdapter(sqlCommand)
            sqlAdapter.Fill(sqlTable)

            ' Exactly one row means the table exists; zero or several matching rows both count
            ' as missing.
            Return sqlTable.Rows.Count = 1
        Finally
            sqlCommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Determines whether a specified foreign key constraint already exists
    ''' </summary>
    ''' <param name="constraint">The foreign key constraint</param>
    Private Function DoesForeignKeyExist(ByVal constraint As ForeignKeyConstraint) As Boolean
        ' note that SQL does not support the querying of constraints based on the name
        ' of the constraint; instead the sp_fkeys stored prodecure allows you to query
        ' the related table and column

        Dim sqlCommand As New SqlCommand("sp_fkeys")
        Try
            sqlCommand.Transaction = _sqlTransaction
            sqlCommand.Connection = _cnxn
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.Parameters.Add(New SqlParameter("@fktable_name", _
                    constraint.Table.TableName))
            sqlCommand.Parameters.Add(New SqlParameter("@pktable_name", _
                    constraint.RelatedTable.TableName))

            Dim sqlTable As New DataTable()
            sqlTable.Locale = CultureInfo.InvariantCulture
            Dim sqlAdapter As New SqlDataAdapter(sqlCommand)
            sqlAdapter.Fill(sqlTable)

            ' sp_fkeys returns one row per column pair for keys from this table to the related
            ' one; the key is treated as present when a row carries the constraint name.
            Dim fkRow As DataRow
            For Each fkRow In sqlTable.Rows
                If CStr(fkRow("FK_NAME")) = constraint.ConstraintName Then
                    Return True
                End If
            Next
            Return False
        Finally
            sqlCommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Determines whether a specified unique or primary key constraint already exists
    ''' </summary>
    ''' <param name="constraint">The unique or primary key constraint</param>
    Private Function DoesConstraintExist(ByVal constraint As Constraint) As Boolean
        ' note that SQL does not support the querying of indexes based on the name
        ' of the index; instead the sp_helpindex stored prodecure allows you to query
        ' the indexes for a specific table

        Dim sqlCommand As New SqlCommand("sp_helpindex")
        Try
            sqlCommand.Transaction = _sqlTransaction
            sqlCommand.Connection = _cnxn
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.Parameters.Add(New SqlParameter("@objname", _
                    constraint.Table.TableName))

            Dim sqlTable As New DataTable()
            sqlTable.Locale = CultureInfo.InvariantCulture
            Dim sqlAdapter As New SqlDataAdapter(sqlCommand)
            sqlAdapter.Fill(sqlTable)

            Dim constraintRow As DataRow
            For Each constraintRow In sqlTable.Rows
                ' Unique constraints are backed by an index of the same name, which is why the
                ' index list is searched for the constraint name.
                If CStr(constraintRow("index_name")) = constraint.ConstraintName Then
                    Return True
                End If
            Next
            Return False
        Finally
            sqlCommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Ensures that the connection and transaction are closed
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' The transaction is only non-null here if CheckTables was left by an exception.
        If _sqlTransaction IsNot Nothing Then
            _sqlTransaction.Dispose()
        End If
        If _cnxn IsNot Nothing Then
            _cnxn.Dispose()
        End If
    End Sub
End Class
