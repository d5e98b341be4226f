' Describes one application variant through read-only properties: settings, license and database
' file names, the title, which call and data provider to use, which toolbar buttons show, and the
' splash and logo images. System.Drawing is imported for the Icon and Image property types. Nested
' enums give the allowed provider, flavour and stream method values.
Imports System.Drawing

Public Interface IApplicationType
    ReadOnly Property SettingsFileName() As String
    ReadOnly Property SettingsKey() As String
    ReadOnly Property LicenseExtension() As String
    ReadOnly Property LicenseFile() As String
    ReadOnly Property Title() As String
    ReadOnly Property CallProviderType() As CallProvider
    ReadOnly Property DataProviderType() As DataProvider
    ''' <summary>
    ''' These flags are separate from CallProviderType, and nothing here keeps them consistent with
    ''' it.
    ''' </summary>
    ReadOnly Property VxBasedCallProvider() As Boolean
    ReadOnly Property NxBasedCallProvider() As Boolean
    ReadOnly Property Flavour() As FunctionalityFlavour
    ReadOnly Property DBFileName() As String
    ReadOnly Property SettingsInifile() As String
    ReadOnly Property CallProviderName() As String
    ReadOnly Property NextButtonVisible() As Boolean
    ReadOnly Property RecordingButtonVisible() As Boolean
    ReadOnly Property DelayDumpButtonVisible() As Boolean
    ReadOnly Property LockCallButtonVisible() As Boolean
    ReadOnly Property SplashIcon() As Icon
    ReadOnly Property SplashBackground() As Image
    ReadOnly Property ToolStripLogo() As Image
    ReadOnly Property LivewireStreamMethod() As LivewireStreamMethodType

    ''' <summary>
    ''' Unknown is declared first, so it has the value 0 and is the default of an unset
    ''' CallProvider.
    ''' </summary>
    Enum CallProvider
        Unknown
        Nx
        Solo
        Vx
        iQ
        HX6
    End Enum

    Enum DataProvider
        OleDb
        SQLServer
    End Enum

    Enum FunctionalityFlavour
        XScreenFlavour
        SoloFlavour
    End Enum

    Enum LivewireStreamMethodType
        None
        TCP
        LWCP
    End Enum

End Interface
