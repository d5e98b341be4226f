' A value-type record of five public strings, so assignment copies all five.
Option Strict On

Structure XScreenLicenseRequest
    Public EmailAddress As String
    Public Site As String
    Public Notes As String
    Public Dealer As String
    Public Country As String
End Structure
