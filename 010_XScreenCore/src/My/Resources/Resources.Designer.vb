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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("XScreen.Core.Resources", GetType(Resources).Assembly)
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
        
        Public ReadOnly Property _16_9_lohi_12() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_16_9_lohi_12", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property _16_9_lohi_6() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_16_9_lohi_6", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property _4_3_hi_12() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_3_hi_12", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property _4_3_hi_6() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_3_hi_6", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property _4_3_lo_12() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_3_lo_12", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property _4_3_lo_6() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_3_lo_6", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property _5_4_lohi_12() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_5_4_lohi_12", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property _5_4_lohi_6() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_5_4_lohi_6", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property AboutTitle() As String
            Get
                Return ResourceManager.GetString("AboutTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property add() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("add", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property arrow_down_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_down_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property arrow_up_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_up_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property AudioCheckDevices() As String
            Get
                Return ResourceManager.GetString("AudioCheckDevices", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioIOErrorListing() As String
            Get
                Return ResourceManager.GetString("AudioIOErrorListing", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioIOSelectAnInput() As String
            Get
                Return ResourceManager.GetString("AudioIOSelectAnInput", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioIOSelectAnOutput() As String
            Get
                Return ResourceManager.GetString("AudioIOSelectAnOutput", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioIOSettingsNotValid() As String
            Get
                Return ResourceManager.GetString("AudioIOSettingsNotValid", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioIOShowOnMaster() As String
            Get
                Return ResourceManager.GetString("AudioIOShowOnMaster", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioIOSoundcardName() As String
            Get
                Return ResourceManager.GetString("AudioIOSoundcardName", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioMOHErrorTitle() As String
            Get
                Return ResourceManager.GetString("AudioMOHErrorTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioSilentMode() As String
            Get
                Return ResourceManager.GetString("AudioSilentMode", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property BG_tile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BG_tile", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property book_open() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("book_open", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property box_software() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("box_software", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property BrowserAudioEditor() As String
            Get
                Return ResourceManager.GetString("BrowserAudioEditor", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property BrowserImage() As String
            Get
                Return ResourceManager.GetString("BrowserImage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property BuddyVersionMismatch() As String
            Get
                Return ResourceManager.GetString("BuddyVersionMismatch", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_device_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_device_1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_device_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_device_2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_device_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_device_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_device_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_device_4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_device_5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_device_5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_device_6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_device_6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_device_7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_device_7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_device_8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_device_8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_handset() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_handset", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_grey_headset() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_grey_headset", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_device_1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_device_1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_device_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_device_2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_device_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_device_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_device_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_device_4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_device_5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_device_5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_device_6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_device_6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_device_7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_device_7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_device_8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_device_8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_handset() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_handset", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property bullet_square_yellow_headset() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bullet_square_yellow_headset", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property CallLogFillingPhonebookError() As String
            Get
                Return ResourceManager.GetString("CallLogFillingPhonebookError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CallLogFillingPhonebookSQLConnectionError() As String
            Get
                Return ResourceManager.GetString("CallLogFillingPhonebookSQLConnectionError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property category_against() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_against", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_boxing_gloves_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_boxing_gloves_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_boxing_gloves_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_boxing_gloves_red", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_businessman() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_businessman", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_child() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_child", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_flag_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_flag_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_flag_chequered() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_flag_chequered", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_flag_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_flag_green", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_flag_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_flag_red", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_flag_yellow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_flag_yellow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_for() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_for", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_idea() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_idea", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_looser() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_looser", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_love() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_love", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_none() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_none", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_old_man() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_old_man", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_old_woman() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_old_woman", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_request() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_request", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_star_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_star_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_star_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_star_green", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_star_grey() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_star_grey", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_star_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_star_red", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_star_yellow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_star_yellow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_winner() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_winner", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property category_woman() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("category_woman", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property check2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property closeapp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("closeapp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property CloseConfirm() As String
            Get
                Return ResourceManager.GetString("CloseConfirm", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CloseConfirm2() As String
            Get
                Return ResourceManager.GetString("CloseConfirm2", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CloseConfirm3() As String
            Get
                Return ResourceManager.GetString("CloseConfirm3", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CloseConfirm4() As String
            Get
                Return ResourceManager.GetString("CloseConfirm4", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property database_go() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("database_go", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property DefaultLayout() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("DefaultLayout", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("delete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property DeleteSelected() As String
            Get
                Return ResourceManager.GetString("DeleteSelected", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DeviceNotRegistered() As String
            Get
                Return ResourceManager.GetString("DeviceNotRegistered", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property deviceNotSelected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("deviceNotSelected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property DevicesAddDeviceError() As String
            Get
                Return ResourceManager.GetString("DevicesAddDeviceError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property deviceSelected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("deviceSelected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property DialFailed() As String
            Get
                Return ResourceManager.GetString("DialFailed", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DialNoFreeLines() As String
            Get
                Return ResourceManager.GetString("DialNoFreeLines", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DialNotFound() As String
            Get
                Return ResourceManager.GetString("DialNotFound", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DialPasswordIncorrect() As String
            Get
                Return ResourceManager.GetString("DialPasswordIncorrect", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DirectoryFillingErrorTitle() As String
            Get
                Return ResourceManager.GetString("DirectoryFillingErrorTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DirectoryLimitReached() As String
            Get
                Return ResourceManager.GetString("DirectoryLimitReached", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DirectoryOkValidation() As String
            Get
                Return ResourceManager.GetString("DirectoryOkValidation", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property EditorFailedToOpenErrorTitle() As String
            Get
                Return ResourceManager.GetString("EditorFailedToOpenErrorTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorInitDevices() As String
            Get
                Return ResourceManager.GetString("ErrorInitDevices", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorStartingTitle() As String
            Get
                Return ResourceManager.GetString("ErrorStartingTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property female24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("female24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property forbidden() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("forbidden", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property forbidden48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("forbidden48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property garbage_error() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("garbage_error", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property green24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("green24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property hd_logo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hd_logo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property IQIcon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("IQIcon", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Public ReadOnly Property LayoutReplace() As String
            Get
                Return ResourceManager.GetString("LayoutReplace", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicenseCheckFail() As String
            Get
                Return ResourceManager.GetString("LicenseCheckFail", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicenseReRequest() As String
            Get
                Return ResourceManager.GetString("LicenseReRequest", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingEnterDetails() As String
            Get
                Return ResourceManager.GetString("LicensingEnterDetails", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingExpired() As String
            Get
                Return ResourceManager.GetString("LicensingExpired", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingExpireWarning() As String
            Get
                Return ResourceManager.GetString("LicensingExpireWarning", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingFailedToWrite() As String
            Get
                Return ResourceManager.GetString("LicensingFailedToWrite", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingInstalled() As String
            Get
                Return ResourceManager.GetString("LicensingInstalled", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingLicenseAlreadyInstalled() As String
            Get
                Return ResourceManager.GetString("LicensingLicenseAlreadyInstalled", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingLicenseInstalled() As String
            Get
                Return ResourceManager.GetString("LicensingLicenseInstalled", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingLiteGeneric() As String
            Get
                Return ResourceManager.GetString("LicensingLiteGeneric", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingMaxLinesExceeded() As String
            Get
                Return ResourceManager.GetString("LicensingMaxLinesExceeded", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingNameMinimumLength() As String
            Get
                Return ResourceManager.GetString("LicensingNameMinimumLength", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingOnlyBuddy() As String
            Get
                Return ResourceManager.GetString("LicensingOnlyBuddy", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingPendingRequest() As String
            Get
                Return ResourceManager.GetString("LicensingPendingRequest", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingPendingRequestXScreen() As String
            Get
                Return ResourceManager.GetString("LicensingPendingRequestXScreen", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingProblem() As String
            Get
                Return ResourceManager.GetString("LicensingProblem", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingProblemGenerating() As String
            Get
                Return ResourceManager.GetString("LicensingProblemGenerating", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingRequestSubmitProblem() As String
            Get
                Return ResourceManager.GetString("LicensingRequestSubmitProblem", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingRequestSubmitted() As String
            Get
                Return ResourceManager.GetString("LicensingRequestSubmitted", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingRevoked() As String
            Get
                Return ResourceManager.GetString("LicensingRevoked", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingSendToBionics() As String
            Get
                Return ResourceManager.GetString("LicensingSendToBionics", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingUnknownFile() As String
            Get
                Return ResourceManager.GetString("LicensingUnknownFile", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingValidEmailRequired() As String
            Get
                Return ResourceManager.GetString("LicensingValidEmailRequired", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LicensingWrongType() As String
            Get
                Return ResourceManager.GetString("LicensingWrongType", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LineClosed() As String
            Get
                Return ResourceManager.GetString("LineClosed", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property lines_BG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lines_BG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property LineStatusActive() As String
            Get
                Return ResourceManager.GetString("LineStatusActive", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LineStatusHeld() As String
            Get
                Return ResourceManager.GetString("LineStatusHeld", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LineStatusRinging() As String
            Get
                Return ResourceManager.GetString("LineStatusRinging", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LineStatusScreened() As String
            Get
                Return ResourceManager.GetString("LineStatusScreened", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LocationSettingsFormTitle() As String
            Get
                Return ResourceManager.GetString("LocationSettingsFormTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LocationSettingsInfoText() As String
            Get
                Return ResourceManager.GetString("LocationSettingsInfoText", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property lock() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lock", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property lock_small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lock_small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property magic_wand() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("magic_wand", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property male24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("male24", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property message() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("message", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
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
        
        Public ReadOnly Property NxIcon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("NxIcon", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Public ReadOnly Property NXTalent() As String
            Get
                Return ResourceManager.GetString("NXTalent", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property oszillograph() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("oszillograph", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property oszillograph1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("oszillograph1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property oszillographb_w() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("oszillographb_w", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property oszillographsmall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("oszillographsmall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property oszillographsmallb_w() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("oszillographsmallb_w", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property package() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("package", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property PattonConnecting() As String
            Get
                Return ResourceManager.GetString("PattonConnecting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PattonInvalidUserPassword() As String
            Get
                Return ResourceManager.GetString("PattonInvalidUserPassword", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PattonIPInvalid() As String
            Get
                Return ResourceManager.GetString("PattonIPInvalid", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PattonLockedOut() As String
            Get
                Return ResourceManager.GetString("PattonLockedOut", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PattonPinging() As String
            Get
                Return ResourceManager.GetString("PattonPinging", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PattonSaveChanges() As String
            Get
                Return ResourceManager.GetString("PattonSaveChanges", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PattonSearchRangeInvalid() As String
            Get
                Return ResourceManager.GetString("PattonSearchRangeInvalid", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PattonSearchRangeToInvalid() As String
            Get
                Return ResourceManager.GetString("PattonSearchRangeToInvalid", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PattonTimedOut() As String
            Get
                Return ResourceManager.GetString("PattonTimedOut", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PB_logo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PB_logo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property phone_call() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("phone_call", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property phone_call1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("phone_call1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property phone_conference_f01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("phone_conference_f01", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property phone_conference_f02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("phone_conference_f02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property phone_hang_up() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("phone_hang_up", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property phone_pick_up() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("phone_pick_up", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property PositionFlag() As String
            Get
                Return ResourceManager.GetString("PositionFlag", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PrizeWinnerSubject() As String
            Get
                Return ResourceManager.GetString("PrizeWinnerSubject", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PrizeWinnerTemplate() As String
            Get
                Return ResourceManager.GetString("PrizeWinnerTemplate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property RestartingPleaseWait() As String
            Get
                Return ResourceManager.GetString("RestartingPleaseWait", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ScreenedHold() As String
            Get
                Return ResourceManager.GetString("ScreenedHold", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SelectMode() As String
            Get
                Return ResourceManager.GetString("SelectMode", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SelectValidGeneric() As String
            Get
                Return ResourceManager.GetString("SelectValidGeneric", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsAutoIp() As String
            Get
                Return ResourceManager.GetString("SettingsAutoIp", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsBuddyPrefixRequired() As String
            Get
                Return ResourceManager.GetString("SettingsBuddyPrefixRequired", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsDataGroupRequired() As String
            Get
                Return ResourceManager.GetString("SettingsDataGroupRequired", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsHandsetExpired() As String
            Get
                Return ResourceManager.GetString("SettingsHandsetExpired", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsHandsetRegistration() As String
            Get
                Return ResourceManager.GetString("SettingsHandsetRegistration", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsLocationTestError() As String
            Get
                Return ResourceManager.GetString("SettingsLocationTestError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsLocationTestNoNumber() As String
            Get
                Return ResourceManager.GetString("SettingsLocationTestNoNumber", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsLocationTestTooShort() As String
            Get
                Return ResourceManager.GetString("SettingsLocationTestTooShort", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsPortRangeInvalid() As String
            Get
                Return ResourceManager.GetString("SettingsPortRangeInvalid", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsSoloServerRequired() As String
            Get
                Return ResourceManager.GetString("SettingsSoloServerRequired", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsWaveInBuffer10() As String
            Get
                Return ResourceManager.GetString("SettingsWaveInBuffer10", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingsWaveOutBuffer10() As String
            Get
                Return ResourceManager.GetString("SettingsWaveOutBuffer10", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ShowSpecificFieldWarning() As String
            Get
                Return ResourceManager.GetString("ShowSpecificFieldWarning", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Solo_splash() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Solo_splash", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property SoloNewVersionAvailable() As String
            Get
                Return ResourceManager.GetString("SoloNewVersionAvailable", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashAreaCodes() As String
            Get
                Return ResourceManager.GetString("SplashAreaCodes", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashBuddyConnecting() As String
            Get
                Return ResourceManager.GetString("SplashBuddyConnecting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashBuddyConnectionRetrying() As String
            Get
                Return ResourceManager.GetString("SplashBuddyConnectionRetrying", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashBuddyWaitingConnect() As String
            Get
                Return ResourceManager.GetString("SplashBuddyWaitingConnect", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashCancelling() As String
            Get
                Return ResourceManager.GetString("SplashCancelling", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashCheckingAreaCodes() As String
            Get
                Return ResourceManager.GetString("SplashCheckingAreaCodes", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashCheckingGeneral() As String
            Get
                Return ResourceManager.GetString("SplashCheckingGeneral", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashCheckingLicense() As String
            Get
                Return ResourceManager.GetString("SplashCheckingLicense", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashCheckingSettings() As String
            Get
                Return ResourceManager.GetString("SplashCheckingSettings", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashConnecting() As String
            Get
                Return ResourceManager.GetString("SplashConnecting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashCreatingObjects() As String
            Get
                Return ResourceManager.GetString("SplashCreatingObjects", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashFillingPhonebook() As String
            Get
                Return ResourceManager.GetString("SplashFillingPhonebook", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashInitialisingAudioServer() As String
            Get
                Return ResourceManager.GetString("SplashInitialisingAudioServer", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SplashLoadingLayout() As String
            Get
                Return ResourceManager.GetString("SplashLoadingLayout", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property toolbar_separator() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("toolbar_separator", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property trafficlight_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trafficlight_green", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property trafficlight_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trafficlight_red", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property up_down() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("up_down", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property UpdateDownloading1() As String
            Get
                Return ResourceManager.GetString("UpdateDownloading1", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property UpdateDownloading2() As String
            Get
                Return ResourceManager.GetString("UpdateDownloading2", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property VersionLabel() As String
            Get
                Return ResourceManager.GetString("VersionLabel", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property view() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("view", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property warning48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("warning48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property wrench() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wrench", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property XScreenLisenceExpiryWarning() As String
            Get
                Return ResourceManager.GetString("XScreenLisenceExpiryWarning", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
