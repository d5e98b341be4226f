Imports System.ComponentModel

''' <summary>
''' Component licence check used through &lt;LicenseProvider(GetType(BBLicenseProvider))&gt; and LicenseManager.Validate.
''' A licence is granted only when the calling LicenseContext holds a saved licence key for the type
''' (at run time: the key compiled into the application's .licenses resource). No key ships with this library.
''' </summary>
Public Class BBLicenseProvider
    Inherits LicenseProvider

    Public Overrides Function GetLicense(context As LicenseContext, type As Type, instance As Object, allowExceptions As Boolean) As License
        Dim key As String = If(context Is Nothing, Nothing, context.GetSavedLicenseKey(type, Nothing))
        If Not String.IsNullOrEmpty(key) Then Return New BBLicense(key)
        If allowExceptions Then Throw New LicenseException(type, instance, "No valid licence key was found for " & type.FullName & ".")
        Return Nothing
    End Function

    Private NotInheritable Class BBLicense
        Inherits License
        Private ReadOnly _key As String

        Public Sub New(key As String)
            _key = key
        End Sub

        Public Overrides ReadOnly Property LicenseKey As String
            Get
                Return _key
            End Get
        End Property

        Public Overrides Sub Dispose()
        End Sub
    End Class
End Class
