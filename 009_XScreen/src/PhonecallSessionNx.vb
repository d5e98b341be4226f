''' <summary>
''' A call on an Nx line. It starts not established; CallProviderNx establishes it once the line
''' leaves the ringing state. A ringing call is a received one. Its call record is made in the Call
''' table at once, filled from the caller's last call.
''' </summary>
<Serializable()>
Public Class PhonecallSessionNx
    Inherits PhonecallSession

    Public Sub New(ByVal ringing As Boolean, ByVal cli As String, ByVal service As NxService, ByVal lineNumber As Integer)
        MyBase.New(Now, ringing, False, cli, service.ProfileName, lineNumber)
        CreateCallRecord(ringing, service.ProfileName)
    End Sub

    ''' <summary>The audio does not pass through XScreen, so there is no jitter to report.</summary>
    Protected Overrides ReadOnly Property ProviderJitter As TimeSpan
        Get
            Return TimeSpan.Zero
        End Get
    End Property

End Class
