' Validates the audio set-up of every configured device and then of every MohParameters entry,
' reporting each stage through the supplied progress callback. A device with no input or output
' name clears SettingsOk. A device that reuses an input or output device-channel pair sets
' Duplicates. Either result ends the check before the Moh entries and the sound card test. The two
' flags are read after CheckAudioSettings returns and are never reset, so calling it twice on one
' instance keeps earlier failures.
Imports PhoneBOX.Audio
Public Class CheckAudio
    Private _devices As New List(Of DeviceParameters)
    Private _settingsOK As Boolean = True
    Private _duplicates As Boolean = False

    Public Sub New()

    End Sub

    Public Sub CheckAudioSettings(ByVal progress As AudioControl.SoundProgressCheck)

        Dim inDev, outDev As New List(Of String)

        ' The channel lists keep the raw name with the zero-based channel for the sound card
        ' check. inDev and outDev hold display keys with a one-based channel, used only to spot
        ' duplicates.
        Dim inChannels, outChannels As New List(Of System.Collections.Generic.KeyValuePair(Of String, Integer))

        progress.Invoke("Checking for input devices")

        For iLine As Integer = 1 To Globals.Devices

            Dim inparams As DeviceParameters = Globals.GetDeviceParameters(CStr(iLine))
            If String.IsNullOrEmpty(inparams.WaveIn) Then

                _settingsOK = False
            ElseIf String.IsNullOrEmpty(inparams.WaveOut) Then
                _settingsOK = False
            ElseIf inDev.Contains(String.Format("{0} (Channel {1})", inparams.WaveIn, inparams.WaveInChannel + 1)) Then
                _duplicates = True
            ElseIf outDev.Contains(String.Format("{0} (Channel {1})", inparams.WaveOut, inparams.WaveOutChannel + 1)) Then
                _duplicates = True
            Else

                inChannels.Add(New KeyValuePair(Of String, Integer)(inparams.WaveIn, inparams.WaveInChannel))
                outChannels.Add(New KeyValuePair(Of String, Integer)(inparams.WaveOut, inparams.WaveOutChannel))
                inDev.Add(String.Format("{0} (Channel {1})", inparams.WaveIn, inparams.WaveInChannel + 1))
                outDev.Add(String.Format("{0} (Channel {1})", inparams.WaveOut, inparams.WaveOutChannel + 1))

            End If

        Next

        progress.Invoke("Input devices checked")
        ' Stops here so that Moh entries and the sound card are never checked against an
        ' incomplete or conflicting device list.
        If _settingsOK = False Or _duplicates Then
            Exit Sub

        Else

            progress.Invoke("Checking for output devices")
            For iLine As Integer = 1 To Globals.MOHs

                Dim params As MohParameters = Globals.GetMohParameters(CStr(iLine))
                If String.IsNullOrEmpty(params.WaveIn) Then

                    _settingsOK = False
                ElseIf inDev.Contains(String.Format("{0} (Channel {1})", params.WaveIn, params.WaveInChannel + 1)) Then
                    _duplicates = True
                Else

                    inChannels.Add(New KeyValuePair(Of String, Integer)(params.WaveIn, params.WaveInChannel))
                    inDev.Add(String.Format("{0} (Channel {1})", params.WaveIn, params.WaveInChannel + 1))

                End If

            Next

            progress.Invoke("Performing sound card check")
            ' The sound card check runs only when everything so far passed, and its result
            ' replaces _settingsOK.
            If _settingsOK And _duplicates = False Then
                _settingsOK = Globals.AudioControl.CheckDeviceChannels(inChannels, outChannels, progress)
            End If
        End If


    End Sub

    Public ReadOnly Property Duplicates() As Boolean
        Get
            Return _duplicates
        End Get
    End Property

    Public ReadOnly Property SettingsOk() As Boolean
        Get
            Return _settingsOK
        End Get
    End Property

End Class
