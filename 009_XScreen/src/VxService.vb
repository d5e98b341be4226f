Imports System.Net
Imports VelroTo.VX

''' <summary>
''' One VX studio as the master's call-provider service (registered as "vx"): its own studio
''' connection, which selects the studio on connecting, and the lines of the chosen show. Line
''' commands go straight to the studio. State changes of lines already shown are raised as
''' LineState; a line not yet shown only keeps its state, for CreateProviders to show it with.
''' </summary>
Public Class VxService
    Inherits Service

    Public Event LineState(ByVal sender As Object, ByVal e As VxStudioLineStateChangedEventArgs)

    Private WithEvents _VxStudio As VelroTo.VX.VxStudio
    Private _LinesRead As Boolean

    ''' <summary>VX line number → line.</summary>
    Public ReadOnly Lines As New Dictionary(Of Integer, VxLine)
    Public ReadOnly StudioDescription As String
    Public Property MasterHandsetEnabled As Boolean
    Public Property MasterHandsetType As MasterHandsetType

    ''' <summary>studioId and studioName are an entry of Vx.AllStudios. Throws when the studio can't be selected.</summary>
    Public Sub New(ByVal vx As Vx, ByVal studioId As String, ByVal studioName As String)
        ProfileName = "vx"
        FirstLineNumber = 1
        StudioDescription = studioName
        _VxStudio = New VelroTo.VX.VxStudio(vx.VxIpAddress, vx.VxUser, vx.VxPassword, CInt(studioId), studioName, TimeSpan.FromSeconds(3))
        If Not _VxStudio.Connect() Then Throw New ApplicationException(String.Format("Failed to attach to VX studio {0}", studioName))
    End Sub

    Public ReadOnly Property VxStudio As VelroTo.VX.VxStudio
        Get
            Return _VxStudio
        End Get
    End Property

    ''' <summary>
    ''' The show's lines, read from the studio's line list on first use. Each entry is "state,
    ''' callstate, direction, caller id, remote, hybrid, ..." and is split keeping empty fields, as the
    ''' studio event's list is; an entry that can't be read is left out.
    ''' </summary>
    Public ReadOnly Property AvailableLines As ICollection(Of VxLine)
        Get
            If Not _LinesRead Then
                _LinesRead = True
                Dim number As Integer = 0
                For Each entry As String In _VxStudio.GetShowLines()
                    number += 1
                    Dim f As String() = entry.Split(","c)
                    Try
                        VxStudio_LineStateChanged(Me, New VxStudioLineStateChangedEventArgs(number,
                            [Enum].Parse(GetType(VxStudioLineStateChangedEventArgs.VxLineState), f(0).Trim()),
                            [Enum].Parse(GetType(VxStudioLineStateChangedEventArgs.VxCallState), f(1).Trim()), CInt(f(5)), f(4).Trim(), f(2).Trim(), 0, 0, False))
                    Catch ex As Exception
                        VxTcpClient.Log.WriteWarning("Line {0} of studio {1} can't be read - {2}", number, StudioDescription, entry)
                    End Try
                Next
                LastLineNumber = number
            End If
            Return Lines.Values
        End Get
    End Property

    Private Sub VxStudio_LineStateChanged(ByVal sender As Object, ByVal e As VxStudioLineStateChangedEventArgs) Handles _VxStudio.OnLineStateChanged
        Dim line As VxLine = Nothing
        SyncLock Lines
            If Not Lines.TryGetValue(e.Line, line) Then
                line = New VxLine(e.Line)
                Lines.Add(e.Line, line)
            End If
        End SyncLock
        If line.Line IsNot Nothing Then
            RaiseEvent LineState(Me, e)
        Else
            line.LineState = e.LineState
            line.CallState = e.CallState
            line.Hybrid = e.Hybrid
            line.Remote = e.Remote
            line.CLI = e.Remote
        End If
    End Sub

    ''' <summary>Not accepting calls is the studio's busy-all.</summary>
    Public Overrides Property AcceptCalls As Boolean
        Get
            Return Not _VxStudio.IsBusy
        End Get
        Set(ByVal value As Boolean)
            _VxStudio.SetStudioIsBusy(Not value)
        End Set
    End Property

    Public Overrides Sub Drop(ByVal session As PhonecallSession)
        _VxStudio.DropLine(session.LineNumber)
    End Sub

    Public Sub DropLine(ByVal lineNumber As Integer)
        _VxStudio.DropLine(lineNumber)
    End Sub

    Public Sub HoldLine(ByVal lineNumber As Integer, ByVal ready As Boolean)
        _VxStudio.HoldLine(lineNumber, ready)
    End Sub

    Public Sub LockLine(ByVal lineNumber As Integer, ByVal locked As Boolean)
        _VxStudio.LockLine(lineNumber, locked)
    End Sub

    Public Sub TakeLine(ByVal lineNumber As Integer, ByVal hybrid As Integer)
        _VxStudio.TakeLine(lineNumber, hybrid)
    End Sub

    Public Sub TakeNext()
        _VxStudio.TakeNext()
    End Sub

    Public Sub CommentLine(ByVal lineNumber As Integer, ByVal comment As String)
        _VxStudio.SetLineComment(lineNumber, comment)
    End Sub

    Public Sub Dial(ByVal line As VxLine, ByVal hybrid As Integer, ByVal number As String)
        _VxStudio.CallLine(line.LineNumber, number, hybrid)
    End Sub

    ''' <summary>Show id → name of the studio's shows.</summary>
    Public Function Shows() As Dictionary(Of Integer, String)
        Return _VxStudio.GetShows()
    End Function

    ''' <summary>Selects the show; its lines are read afresh on the next AvailableLines.</summary>
    Public Sub ConnectToShow(ByVal showId As Integer)
        _VxStudio.SetShow(showId)
        SyncLock Lines
            Lines.Clear()
        End SyncLock
        _LinesRead = False
    End Sub

    ''' <summary>The studio's hybrids, each "[caller channel,air channel,name,...]".</summary>
    Public ReadOnly Property GetHybridList As List(Of String)
        Get
            Return _VxStudio.GetHybridList()
        End Get
    End Property

    ''' <summary>A Livewire channel's multicast stream address: 239.192.(channel / 256).(channel mod 256).</summary>
    Public Function ConvertChannelNumberToLivewireAddress(ByVal channel As Integer) As IPAddress
        Return New IPAddress(New Byte() {239, 192, CByte(channel \ 256), CByte(channel Mod 256)})
    End Function

End Class
