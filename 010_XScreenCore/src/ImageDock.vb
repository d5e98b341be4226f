' Shows an image file in a picture box when the form loads. In preview mode the image comes from
' PreviewImage and the current size mode is kept. Otherwise both the file path and the display
' type come from the imageviewer ini section. PreviewMode and PreviewImage must be set before the
' form loads to have any effect.
Imports System.Windows.Forms.Design
Imports System.IO
Imports VelroTo.Common

Public Class ImageDock

    Private _PreviewMode As Boolean
    Private _PreviewImage As String

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Property PreviewMode As Boolean
        Get
            Return _PreviewMode
        End Get
        Set(ByVal value As Boolean)
            _PreviewMode = value
        End Set
    End Property

    Public Property PreviewImage As String
        Get
            Return _PreviewImage
        End Get
        Set(ByVal value As String)
            _PreviewImage = value
        End Set
    End Property

    Private Sub ImageDock_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim imageFilePath As String = String.Empty

        If _PreviewMode Then
            imageFilePath = _PreviewImage
        Else
            imageFilePath = Settings.IniFile.GetIniSetting(SettingsInifile, "imageviewer", "imagefile", String.Empty)
        End If

        ' A path that does not exist leaves the picture box blank and raises no error.
        If File.Exists(imageFilePath) Then

            If Not _PreviewMode Then
                ' Display types map as 1 Normal, 2 Stretch, 3 Center, 4 AutoSize and 5 Zoom. Any
                ' other number keeps the designer's mode, and non-numeric text or a value above
                ' 255 makes CByte throw.
                Select Case CByte(Settings.IniFile.GetIniSetting(SettingsInifile, "imageviewer", "displaytype", "1"))
                    Case 1
                        PictureBoxImageViewer.SizeMode = PictureBoxSizeMode.Normal

                    Case 2
                        PictureBoxImageViewer.SizeMode = PictureBoxSizeMode.StretchImage

                    Case 4
                        PictureBoxImageViewer.SizeMode = PictureBoxSizeMode.AutoSize

                    Case 3
                        PictureBoxImageViewer.SizeMode = PictureBoxSizeMode.CenterImage

                    Case 5
                        PictureBoxImageViewer.SizeMode = PictureBoxSizeMode.Zoom

                    Case Else
                        'do nothing

                End Select
            End If
            ' Image.FromFile keeps the file open for as long as the image is in use.
            PictureBoxImageViewer.Image = Image.FromFile(imageFilePath)

        End If
    End Sub

  
End Class
