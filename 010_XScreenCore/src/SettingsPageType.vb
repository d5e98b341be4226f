''' <summary>
''' Enumerates settings page kinds, numbered from 0 in declaration order.
''' </summary>
Public Enum SettingsPageType
    Location
    Audio
    Handset
    Buddy
    Data
    Editor
    Chat
    GPIO
    Layout
    Clock
    Web
    Image
    XScreen
    ''' <summary>
    ''' This alias has XScreen's value, 12, so both names compare equal.
    ''' </summary>
    XScreenSettings = XScreen
End Enum
