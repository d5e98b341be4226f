''' <summary>
''' Firmware check used when skipfirmwarecheck is set. It reports that no check is required, so
''' LicenseId.CheckFirmwareVersion returns True without opening a connection. Its other members
''' return neutral values: True, empty text and port 0.
''' </summary>
Public Class FirmwareCheckNoCheck
    Implements IFirmwareCheck

    Public ReadOnly Property FirmwareCheckRequired As Boolean Implements IFirmwareCheck.FirmwareCheckRequired
        Get
            Return False
        End Get
    End Property

    Public Function CheckFirmwareVersion(versionstring As String) As Boolean Implements IFirmwareCheck.CheckFirmwareVersion
        Return True
    End Function

    Public Function FirmwareFailedMessage() As String Implements IFirmwareCheck.FirmwareFailedMessage
        Return String.Empty
    End Function

    Public Function FirmwarePort() As Integer Implements IFirmwareCheck.FirmwarePort
        Return 0
    End Function

    Public Function FirmwareWaitFor() As String Implements IFirmwareCheck.FirmwareWaitFor
        Return String.Empty
    End Function

End Class
