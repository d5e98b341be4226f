''' <summary>
''' Declares a memberless public class, so any code using it can create instances and compare
''' references but read no data.
''' </summary>
Public Class SettingsClock

End Class
