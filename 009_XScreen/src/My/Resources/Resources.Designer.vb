Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Public Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("XScreen.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public ReadOnly Property ModeFullControl() As String
            Get
                Return ResourceManager.GetString("ModeFullControl", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ModeProducer() As String
            Get
                Return ResourceManager.GetString("ModeProducer", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ModeScreener() As String
            Get
                Return ResourceManager.GetString("ModeScreener", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenCallProvConnFailMessage() As String
            Get
                Return ResourceManager.GetString("XScreenCallProvConnFailMessage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenFirmwareCheckFail() As String
            Get
                Return ResourceManager.GetString("XScreenFirmwareCheckFail", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenFirmwareCheckFailMessageHX6() As String
            Get
                Return ResourceManager.GetString("XScreenFirmwareCheckFailMessageHX6", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenFirmwareCheckFailMessageiQ() As String
            Get
                Return ResourceManager.GetString("XScreenFirmwareCheckFailMessageiQ", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenFirmwareCheckFailMessageNx() As String
            Get
                Return ResourceManager.GetString("XScreenFirmwareCheckFailMessageNx", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenFirmwareCheckFailMessageVx() As String
            Get
                Return ResourceManager.GetString("XScreenFirmwareCheckFailMessageVx", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenFormTitle() As String
            Get
                Return ResourceManager.GetString("XScreenFormTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenLicenseNotMached() As String
            Get
                Return ResourceManager.GetString("XScreenLicenseNotMached", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenLivewireUACError() As String
            Get
                Return ResourceManager.GetString("XScreenLivewireUACError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenNoMacAddr() As String
            Get
                Return ResourceManager.GetString("XScreenNoMacAddr", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenSelectDirector() As String
            Get
                Return ResourceManager.GetString("XScreenSelectDirector", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenSelectShow() As String
            Get
                Return ResourceManager.GetString("XScreenSelectShow", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property XScreenSelectStudio() As String
            Get
                Return ResourceManager.GetString("XScreenSelectStudio", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
