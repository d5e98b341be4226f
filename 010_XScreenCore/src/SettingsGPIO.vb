''' <summary>
''' Channels 1 and 2 range 0–32000.
''' </summary>
Public Class SettingsGPIO

End Class
