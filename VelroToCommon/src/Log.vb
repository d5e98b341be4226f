''' <summary>
''' The application log. CreateInstance opens the log file in LogFileFolder (the per-application data folder);
''' SwitchLog instances write their lines into it. General is the switch for general messages.
''' </summary>
Public NotInheritable Class Log
    Private Shared _instance As Log
    Private Shared ReadOnly _general As New SwitchLog("General", "General messages", TraceLevel.Info, Nothing)
    Private ReadOnly _writer As StreamWriter
    Private ReadOnly _folder As String

    Private Sub New(folder As String)
        _folder = folder
        Directory.CreateDirectory(folder)
        _writer = New StreamWriter(Path.Combine(folder, Application.ProductName & ".log"), True, Encoding.UTF8)
        _writer.AutoFlush = True
    End Sub

    ''' <summary>The open log; Nothing before CreateInstance and after CloseInstance.</summary>
    Public Shared ReadOnly Property Instance As Log
        Get
            Return _instance
        End Get
    End Property

    Public Shared ReadOnly Property General As SwitchLog
        Get
            Return _general
        End Get
    End Property

    ''' <summary>The application's data folder (no trailing separator): CommonApplicationData\VelroTo\ProductName.</summary>
    Public Shared ReadOnly Property CommonApplicationData As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VelroTo", Application.ProductName)
        End Get
    End Property

    Public ReadOnly Property LogFileFolder As String
        Get
            Return _folder
        End Get
    End Property

    Public Shared Sub CreateInstance()
        If _instance Is Nothing Then _instance = New Log(CommonApplicationData)
    End Sub

    Public Shared Sub CloseInstance()
        Dim log As Log = _instance
        _instance = Nothing
        If log IsNot Nothing Then
            SyncLock log._writer
                log._writer.Dispose()
            End SyncLock
        End If
    End Sub

    Friend Sub Write(source As String, level As TraceLevel, message As String)
        SyncLock _writer
            If _instance IsNot Me Then Return
            _writer.WriteLine("{0:yyyy-MM-dd HH:mm:ss.fff} {1,-7} {2}: {3}", DateTime.Now, level, source, message)
        End SyncLock
    End Sub
End Class
