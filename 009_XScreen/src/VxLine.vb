Imports VelroTo.VX

''' <summary>
''' One VX line of the attached studio's show (LineNumber is the VX's 1-based line#) with the line
''' and call state, hybrid and remote party last reported for it. Line is the XScreen line it shows
''' as; Nothing until CallProviderVx adds it.
''' </summary>
Public Class VxLine

    Public ReadOnly LineNumber As Integer
    Public ReadOnly IsPriority As Boolean = False
    Public LineState As VxStudioLineStateChangedEventArgs.VxLineState
    Public CallState As VxStudioLineStateChangedEventArgs.VxCallState
    Public Hybrid As Integer
    Public Remote As String = ""
    Public CLI As String = ""
    Public Line As VirtualLine

    Public Sub New(ByVal lineNumber As Integer)
        Me.LineNumber = lineNumber
    End Sub

    ''' <summary>The label the line is shown with: its number.</summary>
    Public ReadOnly Property Name As String
        Get
            Return CStr(LineNumber)
        End Get
    End Property

End Class
