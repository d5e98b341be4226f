' Stand-in for the PhoneBOX audio engine: the sound cards of this machine. There are none here, so
' the stand-in's own configuration lists them: the environment variable PHONEBOX_AUDIO_CARDS as
' "name:inputs:outputs;..." (for example "Desk:2:2;Studio:8:8"), else one card "Stand-in Card" of 8x8.

Namespace MediaDevices

    Public NotInheritable Class SoundCards
        Private Sub New()
        End Sub

        ''' <summary>Card name → {input channels, output channels}.</summary>
        Public Shared Function List() As Dictionary(Of String, Integer())
            Dim config As String = Environment.GetEnvironmentVariable("PHONEBOX_AUDIO_CARDS")
            If String.IsNullOrEmpty(config) Then config = "Stand-in Card:8:8"
            Dim result As New Dictionary(Of String, Integer())
            For Each entry As String In config.Split(";"c)
                Dim parts As String() = entry.Split(":"c)
                If parts.Length = 3 Then result(parts(0).Trim()) = {CInt(parts(1)), CInt(parts(2))}
            Next
            Return result
        End Function
    End Class

End Namespace
