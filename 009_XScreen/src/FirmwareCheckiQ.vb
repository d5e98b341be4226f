' Implements the firmware check for the iQ call provider. It waits for reply lines starting "iQ6"
' and passes the check when the version parsed from the first such line is 1.6 or later.
Imports XScreen.Core
Imports VelroTo.Common

Public Class FirmwareCheckiQ
    Implements IFirmwareCheck

    Public Function FirmwareFailedMessage() As String Implements IFirmwareCheck.FirmwareFailedMessage
        Return My.Resources.XScreenFirmwareCheckFailMessageiQ
    End Function

    Public Function FirmwarePort() As Integer Implements IFirmwareCheck.FirmwarePort
        Return 24
    End Function

    Public Function FirmwareWaitFor() As String Implements IFirmwareCheck.FirmwareWaitFor
        Return "iQ6"
    End Function

    Public Function CheckFirmwareVersion(ByVal versionstring As String) As Boolean Implements IFirmwareCheck.CheckFirmwareVersion
        Try
            ' The check fails when no line carries the prefix, and when a matching line has no dot
            ' or non-numeric parts. Those cases throw, are caught and logged, and end at the final
            ' False.
            For Each v In versionstring.Split(vbCrLf.ToCharArray)
                If v.StartsWith(FirmwareWaitFor) Then
                    ' Five leading characters are dropped before the comma and dot splits. "V" is
                    ' stripped from the major part, so "iQ6: V2.0" gives major 2, minor 0, and
                    ' passes.
                    Dim parts = v.Substring(5, v.Length - 5).Split(","c)(0).Split("."c)
                    Dim major = Integer.Parse(parts(0).Replace("V", String.Empty), System.Globalization.CultureInfo.InvariantCulture)
                    Dim minor = Integer.Parse(parts(1), System.Globalization.CultureInfo.InvariantCulture)
                    Return major > 1 OrElse (major = 1 AndAlso minor >= 6)
                End If
            Next
        Catch ex As Exception
            Log.General.WriteError("Failed to parse version string ({0}) to get firmware version - {1}", versionstring, ex.Message)
        End Try
        Return False
    End Function

    Public ReadOnly Property FirmwareCheckRequired() As Boolean Implements IFirmwareCheck.FirmwareCheckRequired
        Get
            Return True
        End Get
    End Property
End Class
