' Declares how a license identity is obtained and checked: unique ids from the provider and from
' the local machine, MAC addresses, the application type and a locked-master flag.
Option Strict On
Option Explicit On

Public Interface ILicenseId

    ''' <summary>
    ''' The explicit values keep 0 and 1 fixed even if the members are reordered.
    ''' </summary>
    Enum Type
        Solo = 0
        XScreen = 1
    End Enum

    Delegate Function CheckUniqueIdDelegate(ByVal licensedUniqueId As String) As String
    Delegate Function GetUniqueIdDelegate() As String

    Function GetUniqueId() As String
    Function GetProviderUniqueId() As String
    Function GetLocalUniqueId() As String
    Function CheckUniqueId(ByVal licensedUniqueId As String) As String
    Function GetApplicationType() As Type
    ReadOnly Property CallProviderMacAddress() As String
    ReadOnly Property LocalMacAddress() As String
    ReadOnly Property LockedMaster() As Boolean
End Interface
