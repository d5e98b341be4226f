''' <summary>
''' Exception type that carries only a message string.
''' </summary>
Public Class DriverException
    Inherits Exception
    ''' <summary>
    ''' Being Friend, only code in this assembly can create it.
    ''' </summary>
    Friend Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub
End Class
