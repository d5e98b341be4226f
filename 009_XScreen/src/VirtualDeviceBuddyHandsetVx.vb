' Implements a virtual handset device on top of VirtualDevice. It mirrors the call provider's
' lines in a dictionary keyed by line number. It subscribes to each line's session events when the
' line is added and unsubscribes from all of them when the provider clears its lines. Dial, drop,
' answer, park and local drop go straight to the base class. DTMF is sent through the studio
' service instead. Disposal closes the attach wait handle.
Imports VelroTo.VX
Imports VelroTo.Common
Imports System.Net.Sockets
Imports VelroTo.Net
Imports System.Threading
Imports PhoneBOX.Audio
Imports XScreen.Core


<Serializable()> _
Public Class VirtualDeviceBuddyHandsetVx
  Inherits VirtualDevice
  Implements IDisposable

#Region "Declarations"

  ''' <summary>
  ''' NonSerialized fields are not carried through serialization. LocalSendDTMF needs _studio to be
  ''' assigned before it is called.
  ''' </summary>
  <NonSerialized()> _
  Private WithEvents _Vx As VxTcpClientAutoConnect
  <NonSerialized()> _
  Private WithEvents _studio As VxService

  ''' <summary>
  ''' Starts unsignalled and is closed in Dispose.
  ''' </summary>
  <NonSerialized()> _
  Private _Attached As AutoResetEvent = New AutoResetEvent(False)
  <NonSerialized()> _
  Private _AttachSuccess As Boolean
  <NonSerialized()> _
  Private _Owner As Form
  <NonSerialized()> _
  Private _Show As Integer
  <NonSerialized()> _
  Private WithEvents _CallProvider As CallProviderClient
  <NonSerialized()> _
  Private _HandsetOccupied As Boolean
  ''' <summary>
  ''' The session handlers compare against _HandsetLine + 1, so the default of -1 matches line
  ''' number 0.
  ''' </summary>
  <NonSerialized()> _
  Private _HandsetLine As Integer = -1
  ''' <summary>
  ''' Keyed by VirtualLine.LineNumber. Dictionary.Add throws ArgumentException if the same number
  ''' arrives twice without a LinesCleared in between.
  ''' </summary>
  <NonSerialized()> _
  Private _Lines As Dictionary(Of Integer, VirtualLine) = New Dictionary(Of Integer, VirtualLine)
  <NonSerialized()> _
  Private _CurrentLine As VirtualLine

  Private _siezedLine As VxLine
  Private _keyPressQueue As Queue(Of Char) = New Queue(Of Char)

#End Region

#Region "Constructor"

  Public Sub New(ByVal activeColour As Color, _
                 ByVal ownerGuid As Guid, _
                 ByVal ownerIndex As Integer, _
                 ByVal displayPrefix As String, _
                 ByVal owner As Form, _
                 ByVal callProvider As CallProviderClient, _
                 ByVal deviceType As VirtualDevice.DeviceTypes)

    ' Only this constructor sets _Owner and _CallProvider. Because _CallProvider is WithEvents,
    ' this assignment hooks the LineAdded and LinesCleared handlers.
    MyBase.New(activeColour, ownerGuid, ownerIndex, displayPrefix, 1, deviceType)
    _Owner = owner
    _CallProvider = callProvider

  End Sub

  ''' <summary>
  ''' Deserialization goes through the base only, so _Owner, _CallProvider and the VX fields stay
  ''' Nothing and no line events are handled.
  ''' </summary>
  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                    ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

#End Region

#Region "Actions"

  ''' <summary>
  ''' These action overrides add nothing and pass straight to VirtualDevice.
  ''' </summary>
  Public Overrides Sub OnDialLine(ByVal line As VirtualLine, ByVal number As String, ByVal codec As CodecDefinition)
    MyBase.OnDialLine(line, number, codec)
  End Sub

  Protected Overrides Sub OnDropCall(ByVal phoneCallSession As Guid)
    MyBase.OnDropCall(phoneCallSession)
  End Sub

  Protected Overrides Sub OnAnswer(ByVal line As VirtualLine)
    MyBase.OnAnswer(line)
  End Sub

  Protected Overrides Sub OnAnswerNext()
    MyBase.OnAnswerNext()
  End Sub

#End Region

#Region "Call State Handlers"

  Private Sub ProcessLineState(ByVal vxLine As VxLine)
    Console.WriteLine("")
  End Sub

  ''' <summary>
  ''' Handlers added here must be removed in LinesCleared. AddressOf on the same method and instance
  ''' yields equal delegates, so RemoveHandler can detach them there.
  ''' </summary>
  Private Sub _CallProvider_LineAdded(ByVal sender As Object, ByVal e As XScreen.Core.LineEventArgs) Handles _CallProvider.LineAdded
    ' Add the new line to the dictionary
    _Lines.Add(e.VirtualLine.LineNumber, e.VirtualLine)
    ' Need to attach to state changes for the lines
    AddHandler e.VirtualLine.SessionAdded, AddressOf VirtualLine_SessionAdded
    AddHandler e.VirtualLine.SessionRemoving, AddressOf VirtualLine_SessionRemoving
  End Sub

  ''' <summary>
  ''' Detaches before clearing. Otherwise the dropped lines would keep references to this device and
  ''' keep invoking its handlers.
  ''' </summary>
  Private Sub _CallProvider_LinesCleared(ByVal sender As Object, ByVal e As EventArgs) Handles _CallProvider.LinesCleared
    ' Detach from the lines
    For Each line As VirtualLine In _Lines.Values
      RemoveHandler line.SessionAdded, AddressOf VirtualLine_SessionAdded
      RemoveHandler line.SessionRemoving, AddressOf VirtualLine_SessionRemoving
    Next
    ' Clean list
    _Lines.Clear()
  End Sub

  Private Sub VirtualLine_SessionAdded(ByVal sender As Object, ByVal e As XScreen.Core.LineEventArgs)
    ' DirectCast throws InvalidCastException if the event is raised with a sender that is not a
    ' VirtualLine.
    Dim line As VirtualLine = DirectCast(sender, VirtualLine)
    If line.LineNumber = _HandsetLine + 1 Then
    End If
  End Sub

  Private Sub VirtualLine_SessionRemoving(ByVal sender As Object, ByVal e As EventArgs)
    Dim line As VirtualLine = DirectCast(sender, VirtualLine)
    If line.LineNumber = _HandsetLine + 1 Then
    End If
  End Sub

#End Region

#Region "Override Methods"

  Public Overrides Sub LocalPark()
    MyBase.LocalPark()
  End Sub

  Public Overrides Sub LocalDrop()
    MyBase.LocalDrop()
  End Sub

  ''' <summary>
  ''' Unlike the other overrides, this does not call the base. It passes the line first and the key
  ''' second to SendDTMF.
  ''' </summary>
  Public Overrides Sub LocalSendDTMF(ByVal key As Char, ByVal line As Integer)
    Me._studio.VxStudio.SendDTMF(line, key)
  End Sub

#End Region

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean) instead.

  ' To detect redundant calls
  Private disposedValue As Boolean = False

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' disposedValue makes repeat calls no-ops. The wait handle is closed only when disposing is
    ' True.
    If Not Me.disposedValue Then
      If disposing AndAlso _Attached IsNot Nothing Then
        _Attached.Close()
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    ' Cleanup is already done, so the runtime is told not to run a finalizer for this object.
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
