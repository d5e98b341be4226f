''' <summary>
''' The contract LicenseId uses to run a telnet firmware check: whether to check, which port, what
''' text to wait for, the failure message and the version parser.
''' </summary>
Public Interface IFirmwareCheck

    ReadOnly Property FirmwareCheckRequired As Boolean

    Function FirmwarePort() As Integer

    Function FirmwareWaitFor() As String

    Function FirmwareFailedMessage() As String

    Function CheckFirmwareVersion(ByVal versionstring As String) As Boolean

End Interface
