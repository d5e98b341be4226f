' Declares a public class that has no members, fields or behavior of its own.
Imports VelroTo.Common
Imports VelroTo.VX

Public Class SettingsAudio

End Class
