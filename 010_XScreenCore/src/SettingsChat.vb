''' <summary>
''' Defines an empty public class whose only behavior is inherited from Object, with no fields,
''' properties or methods of its own.
''' </summary>
Public Class SettingsChat

End Class
