Imports System
''' <summary>
''' Serializable, so all nine read-only values travel together as one object, and each is set once
''' by the constructor and never changed.
''' </summary>
<System.Serializable()> _
Public Class ConnectedEventArgs
    Inherits EventArgs

    Public ReadOnly ServerVersion As System.Version
    Public ReadOnly ConnectionString As String
    Public ReadOnly SoloGroup As String
    Public ReadOnly DemoMode As Boolean
    Public ReadOnly ProviderSpecificParameter As String
    Public ReadOnly LicenseName As String
    Public ReadOnly LicenseHd As Boolean
    Public ReadOnly LicenseLite As Boolean
    Public ReadOnly MaxLines As Integer

    Public Sub New(ByVal serverVersion As System.Version, ByVal connectionString As String, ByVal soloGroup As String, ByVal demoMode As Boolean, _
        ByVal typeSpecific As String, ByVal licenseName As String, ByVal licenseHd As Boolean, ByVal licenseLite As Boolean, ByVal maxLines As Integer)
        Me.ServerVersion = serverVersion
        Me.ConnectionString = connectionString
        Me.SoloGroup = soloGroup
        Me.DemoMode = demoMode
        ' ProviderSpecificParameter takes the constructor's fifth argument, typeSpecific, so the
        ' parameter and field names differ.
        Me.ProviderSpecificParameter = typeSpecific
        Me.LicenseName = licenseName
        Me.LicenseHd = licenseHd
        Me.LicenseLite = licenseLite
        ' MaxLines is passed through as given, with no range check.
        Me.MaxLines = maxLines
    End Sub

End Class
