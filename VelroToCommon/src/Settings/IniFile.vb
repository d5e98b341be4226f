Namespace Settings

    ''' <summary>
    ''' Reads and writes Windows style ini files ("[section]" lines, "key=value" lines, ";" comments).
    ''' Section and key names compare without case; a missing file, section or key gives the default.
    ''' </summary>
    Public NotInheritable Class IniFile
        Private Shared ReadOnly _lock As New Object

        Private Sub New()
        End Sub

        Public Shared Function GetIniSetting(fileName As String, section As String, key As String, defaultValue As String) As String
            SyncLock _lock
                If Not File.Exists(fileName) Then Return defaultValue
                Return Lookup(File.ReadAllLines(fileName), section, key, defaultValue)
            End SyncLock
        End Function

        ''' <summary>As GetIniSetting; the file may be Unicode (the encoding is taken from its byte order mark).</summary>
        Public Shared Function GetIniSettingW(fileName As String, section As String, key As String, defaultValue As String) As String
            Return GetIniSetting(fileName, section, key, defaultValue)
        End Function

        ''' <summary>Reads ini text from a stream, always from its start, so the same stream can be asked again.</summary>
        Public Shared Function GetIniSettingW(source As Stream, section As String, key As String, defaultValue As String) As String
            source.Position = 0
            Dim lines As New List(Of String)
            Dim reader As New StreamReader(source, Encoding.UTF8, True)
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                lines.Add(line)
            Loop
            Return Lookup(lines, section, key, defaultValue)
        End Function

        ''' <summary>Sets key=value in the section, adding the section, the key or the file where missing.</summary>
        Public Shared Sub SaveIniSetting(fileName As String, section As String, key As String, value As String)
            SyncLock _lock
                Dim lines As New List(Of String)
                If File.Exists(fileName) Then lines.AddRange(File.ReadAllLines(fileName))
                Dim newLine As String = key & "=" & value
                Dim sectionStart As Integer = lines.FindIndex(Function(l) IsSection(l, section))
                If sectionStart < 0 Then
                    lines.Add("[" & section & "]")
                    lines.Add(newLine)
                Else
                    Dim insertAt As Integer = sectionStart + 1
                    Dim i As Integer = sectionStart + 1
                    Do While i < lines.Count AndAlso Not lines(i).Trim().StartsWith("[")
                        If KeyOf(lines(i)) IsNot Nothing AndAlso String.Equals(KeyOf(lines(i)), key, StringComparison.OrdinalIgnoreCase) Then
                            lines(i) = newLine
                            File.WriteAllLines(fileName, lines)
                            Return
                        End If
                        If lines(i).Trim().Length > 0 Then insertAt = i + 1
                        i += 1
                    Loop
                    lines.Insert(insertAt, newLine)
                End If
                File.WriteAllLines(fileName, lines)
            End SyncLock
        End Sub

        Private Shared Function Lookup(lines As IEnumerable(Of String), section As String, key As String, defaultValue As String) As String
            Dim inSection As Boolean = False
            For Each line As String In lines
                If line.Trim().StartsWith("[") Then
                    inSection = IsSection(line, section)
                ElseIf inSection AndAlso String.Equals(KeyOf(line), key, StringComparison.OrdinalIgnoreCase) Then
                    Return line.Substring(line.IndexOf("="c) + 1).Trim()
                End If
            Next
            Return defaultValue
        End Function

        Private Shared Function IsSection(line As String, section As String) As Boolean
            Dim t As String = line.Trim()
            Return t.StartsWith("[") AndAlso t.EndsWith("]") AndAlso String.Equals(t.Substring(1, t.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The key of a "key=value" line; Nothing for comments and other lines.</summary>
        Private Shared Function KeyOf(line As String) As String
            Dim eq As Integer = line.IndexOf("="c)
            If eq <= 0 OrElse line.TrimStart().StartsWith(";") Then Return Nothing
            Return line.Substring(0, eq).Trim()
        End Function
    End Class

End Namespace
