Imports PhoneBOX.Audio

''' <summary>
''' Asks for the number to dial. It opens with the last number a dial succeeded on (reported by
''' DialSuccess from the dial result), so OK redials it. The codec is the engine's default one;
''' a handset dial uses it as well.
''' </summary>
Public Class DialogDial

    Private Shared _LastNumber As String = String.Empty

    Public Sub New(ByVal handset As Boolean)
        InitializeComponent()
        TextBoxNumber.Text = _LastNumber
        TextBoxNumber.SelectAll()
    End Sub

    Public Shared Sub DialSuccess(ByVal number As String)
        _LastNumber = number
    End Sub

    Public ReadOnly Property Codec() As CodecDefinition
        Get
            Return Globals.AudioControl.DefaultCodec
        End Get
    End Property

    Private Sub TextBoxNumber_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxNumber.TextChanged
        OK_Button.Enabled = TextBoxNumber.Text.Trim.Length > 0
    End Sub

End Class
