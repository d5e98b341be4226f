''' <summary>
''' One Nx line (0-based LineNumber) as the AldeBex sessions report it: the state of the column that
''' holds the call, that column, and the caller id. Line is the XScreen line it shows as.
''' </summary>
Public Class NxLine

    ''' <summary>The AldeBex line-state numbers, in this order.</summary>
    Public Enum LineState
        LINE_STATE_IDLE
        LINE_STATE_BUSY_ALL
        LINE_STATE_INVALID
        LINE_STATE_RINGING
        LINE_STATE_ON_AIR
        LINE_STATE_ON_AIR_LOCKED
        LINE_STATE_HANDSET
        LINE_STATE_HANDSET_LOCKED
        LINE_STATE_SPEAKER
        LINE_STATE_SPEAKER_LOCKED
        LINE_STATE_HOLD
        LINE_STATE_READY_HOLD
        LINE_STATE_READY_NEXT
        LINE_STATE_USED_ELSEWHERE
    End Enum

    Private ReadOnly _LineNumber As Integer
    Private _ColumnState As LineState = LineState.LINE_STATE_IDLE
    Private _ActiveColumn, _Session As Integer

    Public Property Line As VirtualLine
    Public Property CLI As String = ""

    Public Sub New(ByVal lineNumber As Integer)
        _LineNumber = lineNumber
    End Sub

    Public ReadOnly Property LineNumber As Integer
        Get
            Return _LineNumber
        End Get
    End Property

    Public ReadOnly Property LineLabel As String
        Get
            Return CStr(_LineNumber + 1)
        End Get
    End Property

    Public ReadOnly Property IsPriority As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Available As Boolean
        Get
            Return _ColumnState <> LineState.LINE_STATE_INVALID
        End Get
    End Property

    Public ReadOnly Property ColumnState As LineState
        Get
            Return _ColumnState
        End Get
    End Property

    Public ReadOnly Property ActiveColumn As Integer
        Get
            Return _ActiveColumn
        End Get
    End Property

    ''' <summary>The AldeBex session that reported the current state.</summary>
    Friend ReadOnly Property Session As Integer
        Get
            Return _Session
        End Get
    End Property

    ''' <summary>
    ''' Takes a reported state; True when it changed the line. Idle from a column other than the one
    ''' holding the call is ignored, so a column going idle does not end a call that sits elsewhere.
    ''' </summary>
    Friend Function Update(ByVal session As Integer, ByVal column As Integer, ByVal state As LineState) As Boolean
        If state = LineState.LINE_STATE_IDLE AndAlso _ColumnState <> LineState.LINE_STATE_IDLE AndAlso (session <> _Session OrElse column <> _ActiveColumn) Then Return False
        If state = _ColumnState AndAlso column = _ActiveColumn AndAlso session = _Session Then Return False
        _ColumnState = state
        _ActiveColumn = column
        _Session = session
        Return True
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("Nx line {0} {1} column {2}", _LineNumber + 1, _ColumnState, _ActiveColumn)
    End Function

End Class
