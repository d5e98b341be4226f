' Implements IFirmwareCheck for VX providers. The base licence class connects to port 20518, waits
' for the text "indi" and passes everything it received to CheckFirmwareVersion. That method looks
' for a quoted server_version value and accepts it when major.minor is 1.1 or higher.
Imports VelroTo.Common

Public Class FirmwareCheckVx
    Implements IFirmwareCheck

    Public Function FirmwareFailedMessage() As String Implements IFirmwareCheck.FirmwareFailedMessage
        Return My.Resources.XScreenFirmwareCheckFailMessageVx
    End Function

    Public Function FirmwarePort() As Integer Implements IFirmwareCheck.FirmwarePort
        Return 20518
    End Function

    Public Function FirmwareWaitFor() As String Implements IFirmwareCheck.FirmwareWaitFor
        Return "indi"
    End Function

#Region "CheckFirmwareVersion"

    ''' <summary>
    ''' Pass firmware version string returned from connection
    ''' to be parsed and firmware version checked if it's
    ''' correct version
    ''' </summary>
    ''' <param name="versionstring">Firmware version string</param>
    ''' <returns>True if firmware version is correct</returns>
    Public Function CheckFirmwareVersion(versionstring As String) As Boolean Implements IFirmwareCheck.CheckFirmwareVersion
        Try
            ' Text without server_version returns False and is not logged.
            If versionstring.Contains("server_version=") Then
                Dim version As String = versionstring.Substring(versionstring.IndexOf("server_version="""))
                version = version.Substring(version.IndexOf(""""c))
                ' Takes the text after the opening quote up to the closing quote. For example,
                ' server_version="1.2.3" gives the parts 1, 2 and 3, and only the first two are
                ' used.
                version = version.Substring(1, version.IndexOf(""""c, 1))
                Dim verNo() As String = version.Split("."c)
                ' Major and minor are joined into one decimal, so "1.2" becomes 1.2 and passes,
                ' while "1.0" fails. A missing quote, or a version with no dot, throws; the error
                ' is logged and the result is False.
                Dim ver As Decimal = Decimal.Parse(String.Format("{0}.{1}", verNo(0), verNo(1)), Globalization.CultureInfo.InvariantCulture)
                Return ver >= 1.1
            End If
        Catch ex As Exception
            Log.General.WriteError("Failed to parse version string ({0}) to get firmware version - {1}", versionstring, ex.Message)
        End Try
        Return False
    End Function

#End Region

    Public ReadOnly Property FirmwareCheckRequired As Boolean Implements IFirmwareCheck.FirmwareCheckRequired
        Get
            Return True
        End Get
    End Property

End Class
