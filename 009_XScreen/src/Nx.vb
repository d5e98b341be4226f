Imports System.Net
Imports AldeBex

''' <summary>AldeBex session numbers: CallProviderNx connects one director and one talent session.</summary>
Public Enum NX_NODEINDEX
    DIRECTOR = 0
    TALENT = 1
End Enum

''' <summary>
''' The Nx phone system through the AldeBex producer control (ProducerControl). The control is made by its ProgId,
''' as CreateObject makes a COM class; under Mono that finds a class of the program carrying the
''' ProgId. The wrapper turns the control's callbacks into shows, directors and lines, and raises
''' its events on the thread the control calls back on.
''' Order: GetShows → ShowListReceived; ConnectToShow (caller) → the show change asks for the
''' directors → DirectorListReceived; AttachToDirector/AttachAsTalent (caller) → show info (lines,
''' hybrids) → LineAdded per line, then AttachedSession0.
''' </summary>
Public Class Nx
    Implements IDisposable

    Public Shared ReadOnly Log As New SwitchLog("Nx", "Nx phone system", TraceLevel.Info, Nothing)
    ''' <summary>Every show and director seen in this process, for the settings page.</summary>
    Public Shared _Shows As New Dictionary(Of String, String)
    Public Shared _DirectorsAll As New Dictionary(Of String, String)

    Public Event ShowListReceived As EventHandler
    Public Event DirectorListReceived As EventHandler
    Public Event AttachedSession0 As EventHandler
    Public Event LineAdded(ByVal line As NxLine)
    Public Event LineState(ByVal line As NxLine)
    Public Event LineSieze(ByVal line As NxLine)
    Public Event LineSelect(ByVal line As NxLine)
    Public Event LineAnswered(ByVal line As NxLine)
    Public Event DialKey(ByVal key As Char)
    Public Event DelayDump(ByVal bOn As Boolean)
    Public Event Recording(ByVal bOn As Boolean)

    Private WithEvents _ProducerControl As AP
    Private ReadOnly _ShowList As New Dictionary(Of String, String)
    Private ReadOnly _Directors As New Dictionary(Of String, Boolean)
    Private ReadOnly _Lines As New Dictionary(Of Integer, NxLine)
    Private _TotalLines, _Hybrids As Integer
    Private _Speaker As Boolean

    ''' <summary>Connects to the Nx at ip. A missing control throws from CreateObject.</summary>
    Public Sub New(ByVal ip As IPAddress, ByVal user As String, ByVal password As String)
        _ProducerControl = CType(CreateObject("AldeBex.AP"), AP)
        _ProducerControl.Connect(ip.ToString, user, password)
    End Sub

    Public ReadOnly Property ProducerControl As AP
        Get
            Return _ProducerControl
        End Get
    End Property

    ''' <summary>Show name → host, from the last GetShows.</summary>
    Public ReadOnly Property Shows As Dictionary(Of String, String)
        Get
            Return _ShowList
        End Get
    End Property

    ''' <summary>Director name → True when the director works in free access mode.</summary>
    Public ReadOnly Property Directors As Dictionary(Of String, Boolean)
        Get
            Return _Directors
        End Get
    End Property

    ''' <summary>Lines by 0-based number.</summary>
    Public ReadOnly Property Lines As Dictionary(Of Integer, NxLine)
        Get
            Return _Lines
        End Get
    End Property

    Public ReadOnly Property TotalLines As Integer
        Get
            Return _TotalLines
        End Get
    End Property

    Public ReadOnly Property Hybrids As Integer
        Get
            Return _Hybrids
        End Get
    End Property

    ''' <summary>The director's speaker, as last reported.</summary>
    Public ReadOnly Property Speaker As Boolean
        Get
            Return _Speaker
        End Get
    End Property

    Public Sub GetShows()
        _ShowList.Clear()
        _ProducerControl.EnumerateShows()
    End Sub

    Private Sub ProducerControl_EnumerateShowsCallback(ByVal strShowName As String, ByVal bRequiresPass As Integer, ByVal bIsActive As Integer, ByVal strHostName As String, ByVal bIsLast As Integer) Handles _ProducerControl.EnumerateShowsCallback
        If Not String.IsNullOrEmpty(strShowName) Then
            _ShowList(strShowName) = strHostName
            SyncLock _Shows
                _Shows(strShowName) = strHostName
            End SyncLock
        End If
        If bIsLast <> 0 Then RaiseEvent ShowListReceived(Me, EventArgs.Empty)
    End Sub

    ''' <summary>The director session has joined a show: its directors are asked for.</summary>
    Private Sub ProducerControl_SendShowChange(ByVal nSession As Integer, ByVal strNewShowName As String, ByVal strOldShowName As String) Handles _ProducerControl.SendShowChange
        If nSession <> NX_NODEINDEX.DIRECTOR Then Return
        _Directors.Clear()
        _ProducerControl.EnumerateDirectors(nSession)
    End Sub

    Private Sub ProducerControl_EnumerateDirectorsCallback(ByVal nSession As Integer, ByVal strDirectorName As String, ByVal bIsTalent As Integer, ByVal bIsFree As Integer, ByVal bIsLast As Integer) Handles _ProducerControl.EnumerateDirectorsCallback
        If bIsTalent = 0 AndAlso Not String.IsNullOrEmpty(strDirectorName) Then
            _Directors(strDirectorName) = bIsFree <> 0
            SyncLock _DirectorsAll
                _DirectorsAll(strDirectorName) = strDirectorName
            End SyncLock
        End If
        If bIsLast <> 0 Then RaiseEvent DirectorListReceived(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Show info follows an attach: it sizes the line grid. Session 0's completes the attach.</summary>
    Private Sub ProducerControl_SendShowInfo(ByVal nSession As Integer, ByVal nMaxLines As Integer, ByVal nHybrids As Integer) Handles _ProducerControl.SendShowInfo
        _TotalLines = nMaxLines
        _Hybrids = nHybrids
        For i = 0 To nMaxLines - 1
            If Not _Lines.ContainsKey(i) Then
                Dim line As New NxLine(i)
                _Lines.Add(i, line)
                RaiseEvent LineAdded(line)
            End If
        Next
        If nSession = NX_NODEINDEX.DIRECTOR Then RaiseEvent AttachedSession0(Me, EventArgs.Empty)
    End Sub

    Private Sub ProducerControl_SendLineState(ByVal nSession As Integer, ByVal nLine As Integer, ByVal nColumn As Integer, ByVal nLineState As Integer, ByVal lElapsedTimeSec As Integer) Handles _ProducerControl.SendLineState
        Dim line As NxLine = Nothing
        If _Lines.TryGetValue(nLine, line) AndAlso line.Update(nSession, nColumn, CType(nLineState, NxLine.LineState)) Then RaiseEvent LineState(line)
    End Sub

    Private Sub ProducerControl_SendRingLine(ByVal nSession As Integer, ByVal strCallerId As String, ByVal nLine As Integer) Handles _ProducerControl.SendRingLine
        Dim line As NxLine = Nothing
        If _Lines.TryGetValue(nLine, line) Then line.CLI = strCallerId
    End Sub

    Private Sub ProducerControl_SendSeizeLine(ByVal nSession As Integer, ByVal nLine As Integer, ByVal nColumn As Integer) Handles _ProducerControl.SendSeizeLine
        Dim line As NxLine = Nothing
        If _Lines.TryGetValue(nLine, line) Then RaiseEvent LineSieze(line)
    End Sub

    Private Sub ProducerControl_SendAnswerLine(ByVal nSession As Integer, ByVal strCallerId As String, ByVal nLine As Integer, ByVal nColumn As Integer) Handles _ProducerControl.SendAnswerLine
        Dim line As NxLine = Nothing
        If _Lines.TryGetValue(nLine, line) Then RaiseEvent LineAnswered(line)
    End Sub

    Private Sub ProducerControl_SendSelectLine(ByVal nSession As Integer, ByVal strCallerId As String, ByVal nLine As Integer, ByVal nColumn As Integer) Handles _ProducerControl.SendSelectLine
        Dim line As NxLine = Nothing
        If _Lines.TryGetValue(nLine, line) Then RaiseEvent LineSelect(line)
    End Sub

    ''' <summary>Dial keys, delay dump, record and speaker are the director's (session 0).</summary>
    Private Sub ProducerControl_SendDialKey(ByVal nSession As Integer, ByVal chKey As Integer) Handles _ProducerControl.SendDialKey
        If nSession = NX_NODEINDEX.DIRECTOR Then RaiseEvent DialKey(ChrW(chKey))
    End Sub

    Private Sub ProducerControl_SendDelayDump(ByVal nSession As Integer, ByVal bOn As Integer) Handles _ProducerControl.SendDelayDump
        If nSession = NX_NODEINDEX.DIRECTOR Then RaiseEvent DelayDump(bOn <> 0)
    End Sub

    Private Sub ProducerControl_SendRecord(ByVal nSession As Integer, ByVal bOn As Integer) Handles _ProducerControl.SendRecord
        If nSession = NX_NODEINDEX.DIRECTOR Then RaiseEvent Recording(bOn <> 0)
    End Sub

    Private Sub ProducerControl_SendSpeaker(ByVal nSession As Integer, ByVal bOn As Integer) Handles _ProducerControl.SendSpeaker
        If nSession = NX_NODEINDEX.DIRECTOR Then _Speaker = bOn <> 0
    End Sub

    Private Sub ProducerControl_SendError(ByVal nSession As Integer, ByVal nErrorNumber As Integer, ByVal strErrorText As String) Handles _ProducerControl.SendError
        Log.WriteError("Nx session {0} error {1} - {2}", nSession, nErrorNumber, strErrorText)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _ProducerControl Is Nothing Then Return
        Try
            _ProducerControl.Disconnect()
        Catch ex As Exception
            Log.WriteWarning("Nx disconnect - {0}", ex.Message)
        End Try
        _ProducerControl = Nothing
    End Sub

End Class
