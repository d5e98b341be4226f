''' <summary>
''' A named trace switch that writes String.Format style lines at or below its level into a Log.
''' When created without a log (before Log.CreateInstance), lines go to Log.Instance as it is at the time of writing.
''' </summary>
Public Class SwitchLog
    Private ReadOnly _switch As TraceSwitch
    Private ReadOnly _log As Log

    Public Sub New(name As String, description As String, defaultLevel As TraceLevel, log As Log)
        _switch = New TraceSwitch(name, description, CInt(defaultLevel).ToString())
        _log = log
    End Sub

    Public ReadOnly Property Level As TraceLevel
        Get
            Return _switch.Level
        End Get
    End Property

    Public Sub WriteLine(format As String, ParamArray args() As Object)
        Write(TraceLevel.Info, format, args)
    End Sub

    Public Sub WriteVerbose(format As String, ParamArray args() As Object)
        Write(TraceLevel.Verbose, format, args)
    End Sub

    Public Sub WriteWarning(format As String, ParamArray args() As Object)
        Write(TraceLevel.Warning, format, args)
    End Sub

    Public Sub WriteError(format As String, ParamArray args() As Object)
        Write(TraceLevel.Error, format, args)
    End Sub

    Private Sub Write(lineLevel As TraceLevel, format As String, args() As Object)
        If lineLevel > Level Then Return
        Dim target As Log = If(_log, Log.Instance)
        If target Is Nothing Then Return
        Dim message As String = If(args Is Nothing OrElse args.Length = 0, format, String.Format(format, args))
        target.Write(_switch.DisplayName, lineLevel, message)
    End Sub
End Class

''' <summary>Switch levels, numbered as TraceLevel so they compare with SwitchLog.Level.</summary>
Public Enum SwitchLevel
    Off = 0
    [Error] = 1
    Warning = 2
    Info = 3
    Verbose = 4
End Enum
