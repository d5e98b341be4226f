' Shared helpers for the Driver calls. They list installed devices by number and name, turn
' nonzero driver return codes into DriverException carrying the driver's message text, and cut
' NUL-terminated byte fields down to strings. The private constructor keeps the class from being
' instantiated.
Imports System.Runtime.InteropServices


Public NotInheritable Class Devices

    Private Const MAX_DEVICES As Integer = 10

    Private Sub New()
    End Sub

    Private Structure DEVSLIST
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MAX_DEVICES)> _
        Public Items As Driver.PT_DEVLIST()

        Public Sub Initialize()
            ReDim Items(MAX_DEVICES - 1)
            For i As Integer = 0 To MAX_DEVICES - 1
                Items(i).Initialize()
            Next
        End Sub
    End Structure

    Public Shared Function GetDeviceList() As Dictionary(Of Integer, String)

        ' The driver fills up to MAX_DEVICES entries and reports the count in num. ReDim Preserve
        ' then keeps only the first num entries, so a count of 0 gives an empty result, and a
        ' repeated device number makes Add throw.
        Dim list As DEVSLIST = Nothing
        Dim buffer As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(DEVSLIST)))
        Dim devCount As Int16

        Dim num As Int16
        Dim result As Dictionary(Of Integer, String)

        Try
            checkError(Driver.DRV_DeviceGetList(buffer, MAX_DEVICES, num))
            list = DirectCast(Marshal.PtrToStructure(buffer, GetType(DEVSLIST)), DEVSLIST)
        Finally
            Marshal.FreeHGlobal(buffer)
        End Try

        ReDim Preserve list.Items(num - 1)

        checkError(Driver.DRV_DeviceGetNumOfList(devCount))

        result = New Dictionary(Of Integer, String)
        For Each Dev As Driver.PT_DEVLIST In list.Items
            result.Add(Dev.dwDeviceNum, bytesToString(Dev.szDeviceName))
        Next

        Return result
    End Function

    Friend Shared Sub checkError(errCode As Integer)
        If errCode <> 0 Then
            ' An 80-character space-padded buffer receives the message, and TrimEnd removes the
            ' padding.
            Dim errMsg As String = Space(80)
            Driver.DRV_GetErrorMessage(errCode, errMsg)
            Throw New DriverException(errMsg.TrimEnd())
        End If
    End Sub


    ' Convert a null terminated string from a byte array to a String
    Friend Shared Function bytesToString(ByVal bytes As Byte()) As String
        ' Decodes with the system default code page and keeps the text up to the first NUL, or all
        ' of it when there is none.
        Dim s As String = System.Text.Encoding.Default.GetString(bytes)
        Dim i As Integer = s.IndexOf(ControlChars.NullChar)
        If (i >= 0) Then
            Return s.Substring(0, i)
        End If
        Return s
    End Function

End Class
