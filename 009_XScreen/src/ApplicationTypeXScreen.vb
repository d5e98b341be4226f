Imports System.Drawing

''' <summary>
''' The XScreen product: settings ini, licence file and call provider. Globals' shared constructor
''' gets it from ApplicationTypeFactory.CreateApplicationType (010), which finds this public class
''' with its parameterless constructor in the entry assembly. The call provider comes from the ini
''' ([xscreen] callprovider = nx, vx, iq or hx6; default nx, as in SettingsXScreen). Data go to SQL
''' Server (OLE DB does not exist under Mono; buddies are handed the master's SQL connection).
''' </summary>
Public Class ApplicationTypeXScreen
    Implements IApplicationType

    Private ReadOnly _Folder As String = VelroTo.Common.Log.CommonApplicationData
    Private ReadOnly _Provider As String

    Public Sub New()
        _Provider = VelroTo.Common.Settings.IniFile.GetIniSetting(SettingsInifile, "xscreen", "callprovider", "nx").Trim.ToLowerInvariant
    End Sub

    Public ReadOnly Property SettingsFileName As String Implements IApplicationType.SettingsFileName
        Get
            Return SettingsInifile
        End Get
    End Property

    Public ReadOnly Property SettingsInifile As String Implements IApplicationType.SettingsInifile
        Get
            Return IO.Path.Combine(_Folder, "XScreen.ini")
        End Get
    End Property

    Public ReadOnly Property SettingsKey As String Implements IApplicationType.SettingsKey
        Get
            Return "xscreen"
        End Get
    End Property

    ''' <summary>Upper case: the licence dialogs compare it with an upper-cased file extension.</summary>
    Public ReadOnly Property LicenseExtension As String Implements IApplicationType.LicenseExtension
        Get
            Return ".XSLIC"
        End Get
    End Property

    Public ReadOnly Property LicenseFile As String Implements IApplicationType.LicenseFile
        Get
            Return IO.Path.Combine(_Folder, "XScreen" & LicenseExtension)
        End Get
    End Property

    Public ReadOnly Property DBFileName As String Implements IApplicationType.DBFileName
        Get
            Return "XScreen.accdb"
        End Get
    End Property

    Public ReadOnly Property Title As String Implements IApplicationType.Title
        Get
            Return "XScreen"
        End Get
    End Property

    Public ReadOnly Property Flavour As IApplicationType.FunctionalityFlavour Implements IApplicationType.Flavour
        Get
            Return IApplicationType.FunctionalityFlavour.XScreenFlavour
        End Get
    End Property

    Public ReadOnly Property DataProviderType As IApplicationType.DataProvider Implements IApplicationType.DataProviderType
        Get
            Return IApplicationType.DataProvider.SQLServer
        End Get
    End Property

    ''' <summary>The ini value in lower case: the providers' dictionary key and, upper-cased, the name shown.</summary>
    Public ReadOnly Property CallProviderName As String Implements IApplicationType.CallProviderName
        Get
            Return _Provider
        End Get
    End Property

    Public ReadOnly Property CallProviderType As IApplicationType.CallProvider Implements IApplicationType.CallProviderType
        Get
            Select Case _Provider
                Case "nx" : Return IApplicationType.CallProvider.Nx
                Case "vx" : Return IApplicationType.CallProvider.Vx
                Case "iq" : Return IApplicationType.CallProvider.iQ
                Case "hx6" : Return IApplicationType.CallProvider.HX6
                Case Else : Return IApplicationType.CallProvider.Unknown
            End Select
        End Get
    End Property

    Public ReadOnly Property NxBasedCallProvider As Boolean Implements IApplicationType.NxBasedCallProvider
        Get
            Return CallProviderType = IApplicationType.CallProvider.Nx
        End Get
    End Property

    Public ReadOnly Property VxBasedCallProvider As Boolean Implements IApplicationType.VxBasedCallProvider
        Get
            Select Case CallProviderType
                Case IApplicationType.CallProvider.Vx, IApplicationType.CallProvider.iQ, IApplicationType.CallProvider.HX6 : Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>On a Vx every director button becomes Take Next, so Next shows for both.</summary>
    Public ReadOnly Property NextButtonVisible As Boolean Implements IApplicationType.NextButtonVisible
        Get
            Return NxBasedCallProvider OrElse VxBasedCallProvider
        End Get
    End Property

    Public ReadOnly Property RecordingButtonVisible As Boolean Implements IApplicationType.RecordingButtonVisible
        Get
            Return NxBasedCallProvider
        End Get
    End Property

    Public ReadOnly Property DelayDumpButtonVisible As Boolean Implements IApplicationType.DelayDumpButtonVisible
        Get
            Return NxBasedCallProvider
        End Get
    End Property

    Public ReadOnly Property LockCallButtonVisible As Boolean Implements IApplicationType.LockCallButtonVisible
        Get
            Return True
        End Get
    End Property

    ''' <summary>A Vx studio lists its hybrids' Livewire channels (LWCP); the other systems are asked over TCP port 93.</summary>
    Public ReadOnly Property LivewireStreamMethod As IApplicationType.LivewireStreamMethodType Implements IApplicationType.LivewireStreamMethod
        Get
            If CallProviderType = IApplicationType.CallProvider.Vx Then Return IApplicationType.LivewireStreamMethodType.LWCP
            Return IApplicationType.LivewireStreamMethodType.TCP
        End Get
    End Property

    ''' <summary>The call provider's icon, as the show and director lists use it.</summary>
    Public ReadOnly Property SplashIcon As Icon Implements IApplicationType.SplashIcon
        Get
            Return If(NxBasedCallProvider, Core.My.Resources.Resources.NxIcon, Core.My.Resources.Resources.IQIcon)
        End Get
    End Property

    ''' <summary>No XScreen splash artwork ships with the code, so the splash is plain.</summary>
    Public ReadOnly Property SplashBackground As Image Implements IApplicationType.SplashBackground
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>The main toolbar's own logo (FormMain sizes the item from it).</summary>
    Public ReadOnly Property ToolStripLogo As Image Implements IApplicationType.ToolStripLogo
        Get
            Return Core.My.Resources.Resources.PB_logo
        End Get
    End Property

End Class
