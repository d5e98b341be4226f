''' <summary>
''' Keeps a copy of the Access call database next to it ("&lt;database&gt;.bak"), taken when the
''' agent starts and then once a day while the master runs. With SQL Server data there is no
''' database file here, so the agent does nothing.
''' </summary>
Public Class AccessBackupAgent

    Private _Timer As Threading.Timer

    Public Sub StartAgent()
        If Globals.DataProvider <> IApplicationType.DataProvider.OleDb Then Exit Sub
        _Timer = New Threading.Timer(AddressOf Backup, Nothing, TimeSpan.Zero, TimeSpan.FromDays(1))
    End Sub

    Public Sub StopAgent()
        If _Timer IsNot Nothing Then _Timer.Dispose()
        _Timer = Nothing
    End Sub

    Private Sub Backup(ByVal state As Object)
        Dim database As String = Globals.DataPath() & Globals.DBFileName
        Try
            If IO.File.Exists(database) Then IO.File.Copy(database, database & ".bak", True)
        Catch ex As Exception
            Log.General.WriteWarning("Database backup of {0} failed - {1}", database, ex.Message)
        End Try
    End Sub

End Class
