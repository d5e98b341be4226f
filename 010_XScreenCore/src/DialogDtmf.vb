Imports PhoneBOX.Audio.MediaSuite

''' <summary>
''' Keypad for sending DTMF digits into the calls of a device that is already in a call. A sound
''' card device (Solo) sends the digit itself; otherwise the virtual device passes it through the
''' call provider to the line of each of its calls.
''' </summary>
Public Class DialogDtmf

    Private ReadOnly _AudioDevice As AudioDeviceMediaSuite
    Private ReadOnly _VirtualDevice As VirtualDevice

    Public Sub New(ByVal device As AudioDeviceMediaSuite)
        Me.New()
        _AudioDevice = device
    End Sub

    Public Sub New(ByVal device As VirtualDevice)
        Me.New()
        _VirtualDevice = device
    End Sub

    Private Sub New()
        InitializeComponent()
        For Each key As Char In "123456789*0#"
            Dim keyButton As New Button
            keyButton.Text = key
            keyButton.Size = New Size(48, 40)
            AddHandler keyButton.Click, AddressOf Key_Click
            FlowLayoutPanelKeys.Controls.Add(keyButton)
        Next
    End Sub

    Private Sub Key_Click(ByVal sender As Object, ByVal e As EventArgs)
        SendDigit(CType(sender, Button).Text(0))
    End Sub

    Private Sub DialogDtmf_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        If "0123456789*#".IndexOf(e.KeyChar) >= 0 Then SendDigit(e.KeyChar)
    End Sub

    Private Sub SendDigit(ByVal digit As Char)
        If _VirtualDevice IsNot Nothing Then
            _VirtualDevice.OnDTMF(digit)
        Else
            _AudioDevice.SendDTMF(digit)
        End If
    End Sub

End Class
