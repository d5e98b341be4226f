''' <summary>
''' A softphone used as a VX handset: the studio connection its line commands go through and the VX
''' line it currently has. The master's own softphone (no buddy client) carries the phone here; a
''' buddy's phone runs on the buddy.
''' </summary>
Public Class AudioDeviceVxHandset

    Public ReadOnly VoipPhone As VoipVxPhone
    Public CurrentLine As VxLine
    Private _VxStudio As VelroTo.VX.VxStudio

    ''' <param name="lineId">"SoftPhone &lt;ip&gt;", the handset's name on the VX.</param>
    ''' <param name="client">The buddy the handset belongs to; Nothing for the master.</param>
    Public Sub New(ByVal vx As Vx, ByVal lineId As String, ByVal client As CallProviderClientProxy)
        If client Is Nothing Then VoipPhone = New VoipVxPhone(lineId)
    End Sub

    Public ReadOnly Property VxStudio As VelroTo.VX.VxStudio
        Get
            Return _VxStudio
        End Get
    End Property

    ''' <summary>
    ''' Binds the handset to a studio connection, connecting it if it is not yet connected. The
    ''' device (Nothing for the master's, made later) is kept by CallProviderVx.
    ''' </summary>
    Public Sub SetDevice(ByVal studio As VelroTo.VX.VxStudio, ByVal device As VirtualDevice)
        _VxStudio = studio
        If Not studio.IsConnected Then studio.Connect()
    End Sub

    ''' <summary>The studio connection is not the handset's; its owner disposes it.</summary>
    Public Sub Dispose()
        If VoipPhone IsNot Nothing Then VoipPhone.CleanUp()
        CurrentLine = Nothing
    End Sub

End Class
