''' <summary>
''' Shows startup progress, version and licence details while the application loads, and lets the
''' user ask to cancel or to open settings. The Shared entry points reach the single instance
''' through Globals.SplashScreen and use Invoke to run the matching worker on the form's thread.
''' Each worker updates its control and calls Refresh at once, so the change shows even while
''' startup work keeps the thread busy. Cancel and Settings are flags that other code reads after a
''' label click sets them.
''' </summary>
Public NotInheritable Class SplashScreen

#Region "Declarations and Properties"

    Private _Cancel As Boolean
    Private _Settings As Boolean
#End Region

#Region "GUI Thread Delegates"
    Private Delegate Sub SetProgressDelegate(ByVal text As String)
    Private Delegate Sub SetLicenseInfoDelegate(ByVal sText As String)
    Private Delegate Sub SetLicenseImageDelegate(ByVal backgroundImage As Image)
    Private Delegate Sub HideSplashDelegate()

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

    Private Sub SplashScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The resource string is a format pattern that receives the four version parts: major,
        ' minor, build and revision.
        LabelVersion.Text = String.Format(My.Resources.VersionLabel, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
        Copyright.Text = My.Application.Info.Copyright
        LabelProgress.Text = ""
        ' Declaring a Shared BringToFront hides the inherited Control method. Because of that,
        ' calls inside this class go through Globals.SplashScreen and not Me.
        BringToFront()
    End Sub

    Public Shared Sub SetLicenseText(ByVal sText As String)
        Globals.SplashScreen.SetLicenseTextInternal(sText)
    End Sub

    Public Sub SetLicenseTextInternal(ByVal sText As String)
        ' Invoke blocks the caller until the label has been updated on the form's thread.
        Me.Invoke(New SetLicenseInfoDelegate(AddressOf SetLicenseInfo), sText)
    End Sub

    Public Sub SetLicenseInfo(ByVal sText As String)
        Try
            If Globals.SplashScreen IsNot Nothing Then
                Me.labelLicenseInfo.Text = sText
                Me.Refresh()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub SetBackgroundImage(ByVal backgroundImage As Image)
        Globals.SplashScreen.SetMyBackgroundImageInternal(backgroundImage)
    End Sub

    Public Sub SetMyBackgroundImageInternal(ByVal backgroundImage As Image)
        Me.Invoke(New SetLicenseImageDelegate(AddressOf SetBackground), backgroundImage)
    End Sub

    Public Sub SetBackground(ByVal background As Image)
        Try
            If Globals.SplashScreen IsNot Nothing Then
                Globals.SplashScreen.BackgroundImage = background
                Me.Refresh()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' If no splash instance exists, the text is only logged as a warning, so callers do not need
    ''' to check first.
    ''' </summary>
    Public Shared Sub SetProgress(ByVal text As String)
        If Globals.SplashScreen IsNot Nothing Then
            Globals.SplashScreen.SetProgressInternal(text)
        Else
            VelroTo.Common.Log.General.WriteWarning("Unable to set splash text - " + text)
        End If
    End Sub

    Private Sub SetProgressInternal(ByVal text As String)
        Try
            ' A disposed form cannot Invoke, so the call is skipped. Any other marshalling error
            ' is logged rather than thrown.
            If Me.IsDisposed = False Then
                Me.Invoke(New SetProgressDelegate(AddressOf SetProgressWorker), text)
            End If
        Catch ex As Exception
            VelroTo.Common.Log.General.WriteWarning(ex.ToString)
        End Try
    End Sub

    Private Sub SetProgressWorker(ByVal text As String)
        Try
            If Globals.SplashScreen IsNot Nothing Then
                If String.IsNullOrEmpty(text) Then
                    LabelProgress.Text = ""
                Else
                    ' A non-empty message gets "..." appended, so "Loading" is shown as
                    ' "Loading...". A null or empty message clears the label.
                    LabelProgress.Text = text + "..."
                End If
                Me.Refresh()
                BringToFront()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub BringToFront()
        Globals.SplashScreen.Invoke(New MethodInvoker(AddressOf BringToFrontInternal))
    End Sub

    Private Shared Sub BringToFrontInternal()
        If Globals.SplashScreen IsNot Nothing Then
            Globals.BringToFront(Globals.SplashScreen.Handle)
        End If
    End Sub

    Private Sub HideSplashWorker()

        Me.Dispose()


    End Sub

    Private Sub LabelCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelCancel.Click
        ' Clicking Cancel disables both labels, so the user can record only one choice, cancel or
        ' settings.
        _Cancel = True
        LabelCancel.Text = My.Resources.SplashCancelling
        LabelSettings.Enabled = False
        LabelCancel.Enabled = False
    End Sub

    Public ReadOnly Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
    End Property

    Public ReadOnly Property Settings() As Boolean
        Get
            Return _Settings
        End Get
    End Property

    Public Property CancelVisible() As Boolean
        Get
            Return LabelCancel.Visible
        End Get
        Set(ByVal value As Boolean)
            LabelCancel.Visible = value
            LabelVersion.Visible = Not value
            Copyright.Visible = Not value
            LabelSettings.Visible = value
        End Set
    End Property

    Private Sub LabelSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelSettings.Click
        _Settings = True
        LabelSettings.Enabled = False
        LabelCancel.Enabled = False
    End Sub
End Class
