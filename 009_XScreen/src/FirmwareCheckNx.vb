Imports System.Globalization
Imports VelroTo.Common

Public Class FirmwareCheckNx
    Implements IFirmwareCheck

    Public Function FirmwareFailedMessage() As String Implements IFirmwareCheck.FirmwareFailedMessage
        Return My.Resources.XScreenFirmwareCheckFailMessageNx
    End Function

    Public Function FirmwarePort() As Integer Implements IFirmwareCheck.FirmwarePort
        Return 24
    End Function

    Public Function FirmwareWaitFor() As String Implements IFirmwareCheck.FirmwareWaitFor
        Return "Nx12"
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
        ' Lines are split on both CR and LF, which leaves empty entries between them; those
        ' entries fail StartsWith and are skipped.
        Dim line As String
        Try
            For Each line In versionstring.Split(vbCrLf.ToCharArray)
                If line.StartsWith("Nx12") Then
                    ' The five characters before the version are dropped, and the text after the
                    ' first comma is ignored. Example: "Nx12 V1.7.3,x" gives "V1.7.3", which
                    ' splits into "V1", "7" and "3".
                    Dim verNo() As String = line.Substring(5, line.Length - 5).Split(",".ToCharArray)(0).Split(".".ToCharArray)
                    ' Only major and minor are kept, and the "V" is stripped: "V1" and "7" become
                    ' major 1 and minor 7. A missing minor part throws and is logged below.
                    Dim major As Integer = Integer.Parse(verNo(0).Replace("V", String.Empty), CultureInfo.InvariantCulture)
                    Dim minor As Integer = Integer.Parse(verNo(1), CultureInfo.InvariantCulture)
                    ' The minimum accepted version is 1.6, so 1.7 passes and 1.5 fails.
                    Return major > 1 OrElse (major = 1 AndAlso minor >= 6)
                End If
            Next
        Catch ex As Exception
            Log.General.WriteError("Failed to parse version string ({0}) to get firmware version - {1}", versionstring, ex.Message)
        End Try
        ' Also reached when no line starts with the wait string, so a missing version counts as a
        ' failed check.
        Return False
    End Function

#End Region

    Public ReadOnly Property FirmwareCheckRequired As Boolean Implements IFirmwareCheck.FirmwareCheckRequired
        Get
            Return True
        End Get
    End Property

End Class
