Imports VelroTo.Common

''' <summary>
''' Wraps a connection to the VX and manages the selecting of Studios on the VX.
''' </summary>
Public Class vSetVXConnection

    ''' <summary>
    ''' Starts as a VxSystem connection and is replaced by a VxStudio when a "select studio" command
    ''' arrives; line commands act only after that.
    ''' </summary>
    Private Property VXConnection As VelroTo.VX.VxTcpClient
    Private LogInfo As New VelroTo.Common.SwitchLog("VX", "VX", TraceLevel.Info, Log.Instance)
    ''' <summary>
    ''' Read when the object is constructed; a missing or malformed setting makes IPAddress.Parse
    ''' throw, so construction fails.
    ''' </summary>
    Public Property Address As System.Net.IPAddress = System.Net.IPAddress.Parse(VelroTo.Common.Settings.IniFile.GetIniSetting(Core.Globals.SettingsInifile, "xscreen", "address", ""))
    Public Property UID As String = "user"
    Public Property PWD As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Core.Globals.SettingsInifile, "xscreen", "password", "")

    Public Sub New()
        VXConnection = New VelroTo.VX.VxSystem(Address, UID, PWD)
        AddEventHandlers(VXConnection)
    End Sub

    Public Event OnSendCommandToVSET(ByVal vxResponse As String)

    Public Sub Send(ByVal client As vSetClient, ByVal commandRequest As String, ByVal waitFor As Integer)
        If Not String.IsNullOrEmpty(commandRequest) Then

            ' Check for the select studio command.
            If commandRequest.StartsWith("select studio") Then
                ' Handlers come off the old connection first, so the dropped connection can no
                ' longer raise events into this object.
                RemoveEventHandlers(VXConnection)

                VXConnection.Disconnect()

                VXConnection = New VelroTo.VX.VxStudio(Address, UID, PWD, GetStudioIDFromCommand(commandRequest), client.Key(), TimeSpan.FromMilliseconds(3000))
                VXConnection.Connect()
                ' AddEventHandlers subscribes through the VXConnection field, so it must run after
                ' the new connection is assigned.
                AddEventHandlers(VXConnection)
            End If

            ' With waitFor above zero the reply is awaited for that many milliseconds and
            ' forwarded if non-empty. Otherwise the command is sent without waiting, and any reply
            ' arrives through OnDataReceived.
            If waitFor > 0 Then

                Dim response As String = VXConnection.SendMessagePassThrough(commandRequest, TimeSpan.FromMilliseconds(waitFor))
                If Not String.IsNullOrEmpty(response) Then
                    RaiseEvent OnSendCommandToVSET(FormatCommandResponse(response))
                End If
            Else

                VXConnection.SendMessage(commandRequest, "", "")

            End If
        End If
    End Sub

    Public Sub LineCommand(ByVal lineCommand As LineCommandType, ByVal line As Core.VirtualLine, ByVal ipAddressOfHandset As String, ByVal lineCallerID As String)
        ' Ignored until a studio has been selected.
        If TypeOf (VXConnection) Is VelroTo.VX.VxStudio Then
            Dim studio As VelroTo.VX.VxStudio = CType(VXConnection, VelroTo.VX.VxStudio)
            Select Case lineCommand
                Case LineCommandType.OnCall
                    studio.CallLine(line.LineNumber, lineCallerID, ipAddressOfHandset)
                Case LineCommandType.OnDrop
                    studio.DropLine(line.LineNumber)
                Case LineCommandType.OnToggleLock
                    'if it is locked then we unlock
                    studio.LockLine(line.LineNumber, Not (line.State = Core.VirtualLine.LineState.Locked))
                Case LineCommandType.OnLock
                    studio.LockLine(line.LineNumber, True)
                Case LineCommandType.OnUnLock
                    studio.LockLine(line.LineNumber, False)
                Case LineCommandType.OnHold
                    ' Reads PhonecallSession.Phonecall, so the line must have a session with a
                    ' phone call.
                    studio.HoldLine(line.LineNumber, line.PhonecallSession.Phonecall.Screened)
                Case LineCommandType.OnUnHold
                    studio.TakeLine(line.LineNumber, ipAddressOfHandset)
                Case LineCommandType.OnTakeLine
                    ' A non-empty caller ID must be numeric, or Convert.ToInt32 throws.
                    If String.IsNullOrEmpty(lineCallerID) Then studio.TakeLine(line.LineNumber, ipAddressOfHandset) Else studio.TakeLine(line.LineNumber, Convert.ToInt32(lineCallerID))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The type test uses the argument while the data and state subscriptions use the field;
    ''' callers pass VXConnection, so the two agree.
    ''' </summary>
    Public Sub AddEventHandlers(ByVal connection As VelroTo.VX.VxTcpClient)
        AddHandler VXConnection.OnDataReceived, AddressOf OnDataReceived
        AddHandler VXConnection.OnConnectionStateChanged, AddressOf OnConnectionStateChanged
        If TypeOf (connection) Is VelroTo.VX.VxStudio Then
            AddHandler CType(connection, VelroTo.VX.VxStudio).OnLineStateChanged, AddressOf LineStateChanged
        End If
    End Sub

    Public Sub RemoveEventHandlers(ByVal connection As VelroTo.VX.VxTcpClient)
        RemoveHandler VXConnection.OnDataReceived, AddressOf OnDataReceived
        RemoveHandler VXConnection.OnConnectionStateChanged, AddressOf OnConnectionStateChanged
        If TypeOf (connection) Is VelroTo.VX.VxStudio Then
            RemoveHandler CType(connection, VelroTo.VX.VxStudio).OnLineStateChanged, AddressOf LineStateChanged
        End If
    End Sub

    Private Sub OnDataReceived(ByVal sender As Object, ByVal e As VelroTo.VX.VxTcpClientDataRecievedEventArgs)
        Dim response As String = e.Data
        LogInfo.WriteLine(String.Format("Received response from VX '{0}'", response))
        response = FormatCommandResponse(response)
        LogInfo.WriteLine(String.Format("Formatted response from VX '{0}'", response))
        RaiseEvent OnSendCommandToVSET(response)
    End Sub

    Private Sub OnConnectionStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        LogInfo.WriteLine("OnConnectionStateChanged.")
    End Sub

    Private Sub LineStateChanged(ByVal sender As Object, ByVal e As VelroTo.VX.VxStudioLineStateChangedEventArgs)
        LogInfo.WriteLine("OnLineStateChanged.")
        RaiseEvent OnLineStateChanged(sender, e)
    End Sub

    Public Event OnLineStateChanged(ByVal Sender As Object, ByVal e As VelroTo.VX.VxStudioLineStateChangedEventArgs)

    Private Function FormatCommandResponse(ByVal commandResponse As String) As String

        Dim formattedCommand As New Text.StringBuilder(commandResponse)
        formattedCommand.Replace("[[]]", "[]")
        ' Adds the VX address after the tag, e.g. "ON_HANDSET, x" becomes "ON_HANDSET,
        ' raddr="<Address>", x".
        formattedCommand.Replace("ON_HANDSET,", String.Format("ON_HANDSET, raddr=""{0}"",", Address.ToString()))

        ' The transaction ID is found in the unformatted response and then removed everywhere it
        ' appears.
        Dim transactionID As String = GetTransactionIDFromCommand(commandResponse)
        If Not String.IsNullOrEmpty(transactionID) Then formattedCommand.Replace(transactionID, "")

        Return formattedCommand.ToString()
    End Function

    '"select studio=64$trxi=1901929533"

    Private Function GetStudioIDFromCommand(ByVal command As String) As Integer
        'select studio = 127

        Dim index As Integer = command.IndexOf("=")
        ' Takes everything after the first "=" less any "$trxi=" marker, e.g. "select studio = 127"
        ' gives " 127", which trims to 127. Non-numeric text makes Convert.ToInt32 throw.
        Dim studio As String = command.Substring(index + 1, (command.Length - index) - 1)
        Dim transactionID As String = GetTransactionIDFromCommand(studio)
        If Not String.IsNullOrEmpty(transactionID) Then studio = studio.Replace(transactionID, "")

        Dim studioID As Integer = Convert.ToInt32(studio.Trim())
        Return studioID
    End Function

    Private Function GetTransactionIDFromCommand(ByVal command As String) As String

        Dim transactionID As String = ""

        ' Returns "" when there is no marker. Otherwise it takes the marker up to the next space
        ' or the end of the string, e.g. "ok $trxi=42 done" gives "$trxi=42".
        Dim index As Integer = command.IndexOf("$trxi=")
        If index > -1 Then
            Dim endIndex As Integer = command.IndexOf(" ", index)
            If endIndex = -1 Then endIndex = command.Length
            transactionID = command.Substring(index, (endIndex - index))
        End If

        Return transactionID
    End Function

End Class
