''' <summary>
''' A call on a VX line. It starts not established; CallProviderVx establishes it once the line is
''' past ringing. received is True for a call first seen ringing in. Its call record is made in the
''' Call table at once, filled from the caller's last call.
''' </summary>
<Serializable()>
Public Class PhonecallSessionVx
    Inherits PhonecallSession

    ''' <summary>The VX line number; settable, unlike the base's.</summary>
    Public Shadows Property LineNumber As Integer

    Public Sub New(ByVal received As Boolean, ByVal cli As String, ByVal service As Service, ByVal lineNumber As Integer)
        MyBase.New(Now, received, False, cli, service.ProfileName, lineNumber)
        Me.LineNumber = lineNumber
        CreateCallRecord(received, service.ProfileName)
    End Sub

    ''' <summary>The audio does not pass through XScreen, so there is no jitter to report.</summary>
    Protected Overrides ReadOnly Property ProviderJitter As TimeSpan
        Get
            Return TimeSpan.Zero
        End Get
    End Property

End Class
