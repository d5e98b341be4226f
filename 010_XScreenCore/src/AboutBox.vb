Imports System.IO
Public NotInheritable Class AboutBox

    Private Sub AboutBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.BackgroundImage = Globals.SplashBackground

        If Globals.CallProvider = IApplicationType.CallProvider.Solo Then
            TextBox1.ForeColor = Color.Red
        Else
            TextBox1.ForeColor = VisualLine.XScreenColour
        End If

        TextBox1.BackColor = Color.White

        Dim AppName As String
        If My.Application.Info.Title <> "" Then
            AppName = My.Application.Info.Title
        Else
            AppName = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        ' The title resource has "Solo" replaced by the application title before the app name is
        ' formatted into its placeholder.
        Me.Text = String.Format(My.Resources.AboutTitle.Replace("Solo", Globals.ApplicationTitle).ToString, AppName)

        ' Initialize all of the text displayed on the About Box.
        Me.Version.Text = String.Format(My.Resources.VersionLabel, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)

        Me.Copyright.Text = My.Application.Info.Copyright

    End Sub

End Class
