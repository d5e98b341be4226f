''' <summary>
''' VX-family licence identity that differs from LicenseIdVxIq only in using FirmwareCheckHX6 for
''' the firmware check.
''' </summary>
Public Class LicenseIdHX6
    Inherits LicenseIdVxIq

#Region "SUB-TYPES"

    Protected Overrides ReadOnly Property FirmwareCheckMethod() As IFirmwareCheck
        Get
            Return New FirmwareCheckHX6
        End Get
    End Property

#End Region

End Class
