' Stand-in for Advantech digital I/O cards (the hardware behind the ADSAPI32 driver and DAQNavi):
' each card's input and output ports are byte arrays, one byte per port of up to 8 channels.
' Cards holds the stand-in's configuration; a test flips an input with SetInput.
Public Class FakeCard

    ''' <summary>The cards the stand-in pretends are installed.</summary>
    Public Shared ReadOnly Cards As New List(Of FakeCard) From {
        New FakeCard(0, "PCI-1730 BoardID=0", 16, 16),
        New FakeCard(1, "PCI-1756 BoardID=1", 32, 32),
        New FakeCard(2, "PCI-1750 BoardID=2", 20, 20)}

    Public ReadOnly Number As Integer
    Public ReadOnly Name As String
    Public ReadOnly InputChannels As Integer
    Public ReadOnly OutputChannels As Integer
    Public ReadOnly Inputs As Byte()
    Public ReadOnly Outputs As Byte()
    ' Interrupt latched by an input change, read and cleared by the driver's event check.
    Friend EventEnabled As Boolean
    Friend InterruptCode As Integer = -1

    Public Sub New(number As Integer, name As String, inputChannels As Integer, outputChannels As Integer)
        Me.Number = number
        Me.Name = name
        Me.InputChannels = inputChannels
        Me.OutputChannels = outputChannels
        Inputs = New Byte((inputChannels + 7) \ 8 - 1) {}
        Outputs = New Byte((outputChannels + 7) \ 8 - 1) {}
    End Sub

    Public Shared Function Find(number As Integer) As FakeCard
        Return Cards.Find(Function(c) c.Number = number)
    End Function

    ''' <summary>Closes or opens input channel <paramref name="index"/> of card <paramref name="number"/> and raises its interrupt.</summary>
    Public Shared Sub SetInput(number As Integer, index As Integer, closed As Boolean)
        Dim card As FakeCard = Find(number)
        SyncLock card
            Dim mask As Byte = CByte(1 << (index Mod 8))
            card.Inputs(index \ 8) = If(closed, card.Inputs(index \ 8) Or mask, card.Inputs(index \ 8) And Not mask)
            ' Interrupt codes are &H3400 plus the channel, for channels 0 to 17.
            card.InterruptCode = &H3400 + Math.Min(index, 17)
            Monitor.PulseAll(card)
        End SyncLock
    End Sub

End Class
