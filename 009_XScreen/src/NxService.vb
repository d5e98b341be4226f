Imports AldeBex

''' <summary>
''' The Nx show as the master's call-provider service (registered under Globals.CallProviderName):
''' lines firstLine to firstLine + totalLines - 1 of one AldeBex session.
''' </summary>
Public Class NxService
    Inherits Service

    Private ReadOnly _Ap As AP
    Private ReadOnly _Session As Integer
    Private ReadOnly _Owner As CallProviderNx
    Private _AcceptCalls As Boolean = True

    Public Sub New(ByVal ap As AP, ByVal session As Integer, ByVal owner As CallProviderNx, ByVal firstLine As Integer, ByVal totalLines As Integer)
        _Ap = ap
        _Session = session
        _Owner = owner
        ProfileName = Core.Globals.CallProviderName
        FirstLineNumber = firstLine
        LastLineNumber = firstLine + totalLines - 1
    End Sub

    ''' <summary>Closing or opening the lines presses the show's Busy All button, which toggles it.</summary>
    Public Overrides Property AcceptCalls As Boolean
        Get
            Return _AcceptCalls
        End Get
        Set(ByVal value As Boolean)
            If value <> _AcceptCalls Then _Ap.PostBusyAllButton(_Session)
            _AcceptCalls = value
        End Set
    End Property

    Public Overrides Sub Drop(ByVal session As PhonecallSession)
        _Owner.DropCall(session.PhonecallSessionGuid)
    End Sub

End Class
