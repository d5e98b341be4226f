Imports System
<System.Serializable()> _
Public Class DTMFEventArgs
    Inherits EventArgs

    Public ReadOnly linenumber As Integer
    Public ReadOnly deviceGUID As Guid
    Public ReadOnly key As Char

    ''' <summary>
    ''' The line argument fills linenumber; key holds a single character as given, with no check on
    ''' which characters are allowed.
    ''' </summary>
    Public Sub New(ByVal line As Integer, ByVal deviceGUID As Guid, ByVal key As Char)
        MyBase.New()
        Me.linenumber = line
        Me.deviceGUID = deviceGUID
        Me.key = key
    End Sub

End Class
