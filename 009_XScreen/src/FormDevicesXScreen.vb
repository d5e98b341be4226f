' Builds the XScreen audio devices, one Livewire record device per virtual device index. On the
' first device request it fills lookup tables of stream addresses, using the configured stream
' method. The TCP method reads SRC/DST listings over a telnet session to the address in the ini
' file. The LWCP method asks a Vx provider for its hybrid list. CreateAudioDevice then reads those
' tables by the device's OwnerIndex. GetValue and SplitSettings parse the telnet listing lines.
Imports System.Net
Imports XScreen.Core
Imports PhoneBOX.Audio
Imports VelroTo.Common
Imports VelroTo.Net

Public Class FormDevicesXScreen
    Inherits FormDevices

    Public Sub New(ByVal dockableBar As DockableBarSolo, ByVal deviceClicked As EventHandler(Of PhonecallMouseEventArgs), ByVal faderStateChanged As EventHandler(Of FaderStateChangedEventArgs))
        MyBase.New(dockableBar, deviceClicked, faderStateChanged)
        ' Address of the TCP stream query; an empty or invalid value makes IPAddress.Parse throw,
        ' which is caught and logged, leaving the TCP tables empty.
        _CallProviderIp = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", "address", "")
    End Sub

    Private _CallProviderIp As String
    ''' <summary>
    ''' The TCP tables are keyed by channel number and hold the split tokens of each listing line.
    ''' The Vx tables are keyed by 1-based hybrid order and hold Livewire addresses.
    ''' </summary>
    Private _Sources As New Dictionary(Of Integer, List(Of String))
    Private _Destinations As New Dictionary(Of Integer, List(Of String))
    Private _SourcesVx As New Dictionary(Of Integer, IPAddress)
    Private _DestinationsVx As New Dictionary(Of Integer, IPAddress)
    Protected Overrides Function CreateAudioDevice(ByVal virtualDevice As VirtualDevice) As AudioDevice
        ' A Static local in an instance method is kept per form instance, so the stream query runs
        ' once, before the first device is built.
        Static FirstTime As Boolean = True
        If FirstTime Then
            QueryCallProviderForLWStreams()
            FirstTime = False
        End If

        ' Index 0 gets no device, but only after the first-time query has run.
        If virtualDevice.OwnerIndex = 0 Then Return Nothing

        Select Case Globals.LivewireStreamMethod
            Case IApplicationType.LivewireStreamMethodType.LWCP
                ' Both a source and a destination must exist for the index. The destination (air)
                ' address becomes WaveIn and the source (caller) address becomes WaveOut.
                If _SourcesVx.ContainsKey(virtualDevice.OwnerIndex) AndAlso _DestinationsVx.ContainsKey(virtualDevice.OwnerIndex) Then
                    Dim deviceParams As New DeviceParameters
                    deviceParams.WaveIn = _DestinationsVx(virtualDevice.OwnerIndex).ToString
                    deviceParams.WaveOut = _SourcesVx(virtualDevice.OwnerIndex).ToString
                    Return Globals.AudioControl.CreateLWRecordDevice2("A"c, "LW" & virtualDevice.OwnerIndex, deviceParams, Globals.AudioFolder, Globals.LocalIp)
                Else
                    Log.General.WriteWarning("No Livewire source found for device {0}", virtualDevice.OwnerIndex)
                End If

            Case IApplicationType.LivewireStreamMethodType.TCP
                If _Sources.ContainsKey(virtualDevice.OwnerIndex) AndAlso _Destinations.ContainsKey(virtualDevice.OwnerIndex) Then
                    Dim RTPE = GetValue("RTPE", _Sources(virtualDevice.OwnerIndex))
                    ' A source is used only when its RTPE token equals "1". ADDR and RTPA keep
                    ' only the text before the first space.
                    If Not String.IsNullOrEmpty(RTPE) AndAlso RTPE = "1" Then
                        Dim deviceParams As New DeviceParameters
                        deviceParams.WaveIn = GetValue("ADDR", _Destinations(virtualDevice.OwnerIndex)).Split(" "c)(0)
                        deviceParams.WaveOut = GetValue("RTPA", _Sources(virtualDevice.OwnerIndex)).Split(" "c)(0)
                        ' For example, OwnerIndex 3 gives a device named "LW3".
                        Return Globals.AudioControl.CreateLWRecordDevice2("A"c, "LW" & virtualDevice.OwnerIndex, deviceParams, Globals.AudioFolder, Globals.LocalIp)
                    Else
                        Log.General.WriteLine("Livewire source found for device {0} not enabled", virtualDevice.OwnerIndex)
                    End If
                Else
                    Log.General.WriteWarning("No Livewire source found for device {0}", virtualDevice.OwnerIndex)
                End If
            Case Else
                Log.General.WriteWarning("No Livewire source found for device {0} - invalid livewire search method", virtualDevice.OwnerIndex)
        End Select
        Return Nothing
    End Function

    Private Sub QueryCallProviderForLWStreams()
        Select Case Globals.LivewireStreamMethod
            Case IApplicationType.LivewireStreamMethodType.TCP
                Try
                    Log.General.WriteLine("Querying LW streams - telnet method")
                    _Sources.Clear()
                    _Destinations.Clear()

                    ' Disconnecting in Finally closes the session even when a SendAndWait throws.
                    ' The session log read afterwards holds whatever arrived before the failure.
                    Dim telnet As New TelnetClient(IPAddress.Parse(_CallProviderIp), 93, 3000)
                    Try
                        telnet.Connect()
                        telnet.SendAndWait("SRC", "END", vbCrLf)
                        telnet.SendAndWait("DST", "END", vbCrLf)
                    Finally
                        telnet.Disconnect()
                    End Try
                    Log.General.WriteVerbose(telnet.SessionLog)
                    For Each line In telnet.SessionLog.Split(vbCrLf.ToCharArray)
                        If line.StartsWith("SRC ") Then
                            Dim sourceInfo = SplitSettings(line)
                            ' Token 1 of a listing line is its channel number and becomes the key.
                            ' A duplicate channel makes Add throw, so the remaining lines are
                            ' skipped.
                            _Sources.Add(CInt(sourceInfo(1)), sourceInfo)
                        ElseIf line.StartsWith("DST ") Then
                            Dim destInfo = SplitSettings(line)
                            _Destinations.Add(CInt(destInfo(1)), destInfo)
                        End If
                    Next

                Catch ex As Exception
                    Log.General.WriteError("Retrieving sources/destinations - {0}", ex.ToString)
                End Try
            Case IApplicationType.LivewireStreamMethodType.LWCP
                Try
                    Log.General.WriteLine("Querying LW streams - LWCP method")
                    ' For any other provider type the Vx tables stay empty, so every device logs
                    ' "No Livewire source found".
                    If TypeOf MyBase.CallProvider Is CallProviderVx Then
                        Dim vxProvider = CType(MyBase.CallProvider, CallProviderVx)
                        Dim hybrids As List(Of String) = vxProvider.VxStudio.GetHybridList
                        Dim virtualDeviceIndex = 0
                        For Each hybrid In hybrids
                            Dim params = vxProvider.VxStudio.VxStudio.SplitList(hybrid)
                            Dim callerAddress As IPAddress = vxProvider.VxStudio.ConvertChannelNumberToLivewireAddress(CInt(params(0)))
                            Dim airAddress As IPAddress = vxProvider.VxStudio.ConvertChannelNumberToLivewireAddress(CInt(params(1)))

                            ' Indices start at 1 and follow the hybrid list order, so they match
                            ' device OwnerIndex values. Field 0 is the caller channel and field 1
                            ' the air channel.
                            virtualDeviceIndex += 1
                            _SourcesVx.Add(virtualDeviceIndex, callerAddress)
                            _DestinationsVx.Add(virtualDeviceIndex, airAddress)
                            Log.General.WriteLine("Found hybrid {0} - {1}, {2}={3}, {4}={5}", virtualDeviceIndex, params(2), params(0), callerAddress.ToString, params(1), airAddress.ToString)
                        Next
                    End If

                Catch ex As Exception
                    Log.General.WriteError("Retrieving LWCP hybrids - {0}", ex.ToString)
                End Try

            Case Else
                Log.General.WriteWarning("Unknow livewire stream detection method")
        End Select
    End Sub

    ''' <summary>
    ''' Returns the text after "NAME:" in the first matching token, or Nothing when there is none.
    ''' Given {"SRC","3","RTPE:1"}, GetValue("RTPE") returns "1".
    ''' </summary>
    Private Shared Function GetValue(ByVal parameterName As String, ByVal parameters As List(Of String)) As String
        For Each param In parameters
            If param.StartsWith(parameterName & ":") Then Return param.Substring(parameterName.Length + 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Splits on spaces outside double quotes and drops the quote characters. SRC 3 NAME:"a b"
    ''' RTPE:1 becomes {"SRC","3","NAME:a b","RTPE:1"}. Consecutive spaces produce empty tokens.
    ''' </summary>
    Private Shared Function SplitSettings(ByVal settingsText As String) As List(Of String)
        Dim result As New Text.StringBuilder
        Dim q As Boolean 'inside a quoted block
        Dim parameters = New List(Of String)
        For Each ch In settingsText.ToCharArray
            If ch = """"c Then
                If q Then
                    q = False
                Else
                    q = True
                End If
            ElseIf ch = " "c AndAlso Not q Then
                parameters.Add(result.ToString)
                q = False
                result = New Text.StringBuilder
            Else
                result.Append(ch)
            End If
        Next
        parameters.Add(result.ToString)
        Return parameters
    End Function

End Class
