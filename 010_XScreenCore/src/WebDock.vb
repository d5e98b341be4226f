' Hosts a web browser that opens the configured default URL on load. It can show an address bar
' and can refresh the page on a timer. The constructor reads the interval and the flags, Load
' starts the timer, and FormClosing disposes it.
Imports System.Windows.Forms.Design
Imports System.Threading
Imports VelroTo.Common

Public Class WebDock

    Private _RefreshEnabled As Boolean
    Private _AddressBarEnabled As Boolean
    Private _RefreshIntervalMs As Long
    ''' <summary>
    ''' A System.Threading timer, so RefreshWebViewer runs on a thread pool thread, not the UI
    ''' thread.
    ''' </summary>
    Private _TimerRefresh As Timer
    Private _TimerRefreshDelegate As TimerCallback

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _TimerRefreshDelegate = New TimerCallback(AddressOf RefreshWebViewer)
        ' The setting is in seconds; the default 60 becomes 60000 ms.
        _RefreshIntervalMs = (Settings.IniFile.GetIniSetting(SettingsInifile, "webviewer", "refreshinterval", 60) * 1000L)
        _RefreshEnabled = CBool(Settings.IniFile.GetIniSetting(SettingsInifile, "webviewer", "enablerefresh", "False"))
        _AddressBarEnabled = CBool(Settings.IniFile.GetIniSetting(SettingsInifile, "webviewer", "showaddressbar", "False"))

    End Sub

    Private Sub WebDock_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            If _RefreshEnabled Then
                _TimerRefresh.Dispose()
                _TimerRefresh = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub WebDock_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim defaultUrl As String = Settings.IniFile.GetIniSetting(SettingsInifile, "webviewer", "defaulturl", String.Empty)
        WebBrowser.Navigate(defaultUrl)
        If _AddressBarEnabled Then
            TextBoxUrl.Text = defaultUrl
        End If

        If _RefreshEnabled Then
            ' The first refresh comes one interval after load, and refreshes repeat at the same
            ' interval after that.
            _TimerRefresh = New Timer(_TimerRefreshDelegate, Nothing, _RefreshIntervalMs, _RefreshIntervalMs)
        End If

        ' Without an address bar the layout collapses to one row, so the browser fills the form.
        If Not _AddressBarEnabled Then
            TableLayoutPanelWeb.RowCount = 1
            TextBoxUrl.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Stops the timer, refreshes on the UI thread through Invoke, then restarts the timer, so a
    ''' slow refresh never overlaps the next tick. Any exception is swallowed, so the callback never
    ''' throws on the pool thread.
    ''' </summary>
    Private Sub RefreshWebViewer(ByVal state As Object)
        Try
            _TimerRefresh.Change(-1, -1)
            Me.Invoke(New MethodInvoker(Sub() WebBrowser.Refresh(WebBrowserRefreshOption.Normal)))
            _TimerRefresh.Change(_RefreshIntervalMs, _RefreshIntervalMs)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TextBoxUrl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxUrl.KeyPress
        ' Enter navigates to whatever text is in the box.
        If e.KeyChar = vbCr Then
            WebBrowser.Navigate(TextBoxUrl.Text)
        End If
    End Sub
       
End Class
