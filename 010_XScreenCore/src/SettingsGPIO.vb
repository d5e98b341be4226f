''' <summary>
''' Channel 1 ranges 0–32000; channel 2 keeps the default 0–100.
''' </summary>
Public Class SettingsGPIO

End Class
