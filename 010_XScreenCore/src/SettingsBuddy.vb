''' <summary>
''' Declares a public class with no members, so instances carry no state and come only from the
''' implicit parameterless constructor.
''' </summary>
Public Class SettingsBuddy

End Class
