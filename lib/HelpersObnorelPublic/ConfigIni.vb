Imports System.IO

Namespace HelpersObnorelPublic

    ''' <summary>
    ''' The application's config.ini in the site's root folder (the program's base folder outside a
    ''' web host): sections of Key=Value lines.
    ''' </summary>
    Friend Class ConfigIni

        Friend Shared ReadOnly Property AppRoot As String
            Get
                Return If(HttpRuntime.AppDomainAppPath, AppDomain.CurrentDomain.BaseDirectory)
            End Get
        End Property

        ''' <summary>
        ''' The path is built fresh on each access and nothing caches the file's content, so
        ''' ReadValue sees a change that WriteValue made on the very next call.
        ''' </summary>
        Friend Shared ReadOnly Property FilePath As String
            Get
                Return Path.Combine(AppRoot, "config.ini")
            End Get
        End Property

        ''' <summary>
        ''' Lines are scanned in order while the section in force is tracked, and the first matching
        ''' key in that section wins. Section and key match case-insensitively. Lines before any
        ''' header belong to the section "". For example, "[Database]" followed by " port = 3306 "
        ''' gives "3306" for ReadValue("database", "Port").
        ''' </summary>
        Friend Shared Function ReadValue(ByVal section As String, ByVal key As String, Optional ByVal defaultValue As String = "") As String
            Dim current As String = ""
            If Not File.Exists(FilePath) Then Return defaultValue
            For Each line As String In File.ReadAllLines(FilePath)
                Dim l As String = line.Trim
                ' A header is any trimmed line that starts with "[" and ends with "]". Its inner
                ' text is not trimmed, so "[ Database ]" does not match "Database".
                If l.StartsWith("[") AndAlso l.EndsWith("]") Then
                    current = l.Substring(1, l.Length - 2)
                ElseIf String.Equals(current, section, StringComparison.OrdinalIgnoreCase) AndAlso l.Contains("=") Then
                    ' The key is the text before the first "=", and the value is all the text
                    ' after it. So "a=b=c" gives key "a" and value "b=c".
                    If String.Equals(l.Substring(0, l.IndexOf("=")).Trim, key, StringComparison.OrdinalIgnoreCase) Then
                        Return l.Substring(l.IndexOf("=") + 1).Trim
                    End If
                End If
            Next
            Return defaultValue
        End Function

        ''' <summary>
        ''' The whole file is read and written back. The first matching key line is replaced by
        ''' "key=value", which drops its old spacing and spelling of the key. Otherwise the new line
        ''' goes after the section's last key line.
        ''' </summary>
        Friend Shared Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
            Dim lines As New List(Of String)(If(File.Exists(FilePath), File.ReadAllLines(FilePath), New String() {}))
            Dim current As String = "", sectionEnd As Integer = -1
            For i As Integer = 0 To lines.Count - 1
                Dim l As String = lines(i).Trim
                If l.StartsWith("[") AndAlso l.EndsWith("]") Then
                    current = l.Substring(1, l.Length - 2)
                    ' A matching header puts the insert point just after it. Each key line of that
                    ' section then moves the point past itself (see below), so blank or comment
                    ' lines after the last key stay after the new one.
                    If String.Equals(current, section, StringComparison.OrdinalIgnoreCase) Then sectionEnd = i + 1
                ElseIf String.Equals(current, section, StringComparison.OrdinalIgnoreCase) AndAlso l.Contains("=") Then
                    If String.Equals(l.Substring(0, l.IndexOf("=")).Trim, key, StringComparison.OrdinalIgnoreCase) Then
                        lines(i) = key & "=" & value
                        File.WriteAllLines(FilePath, lines)
                        Exit Sub
                    End If
                    sectionEnd = i + 1
                End If
            Next
            ' No header for the section was found, so one is appended at the end. For example, an
            ' absent file with WriteValue("Database", "Type", "MySQL") yields the two lines
            ' "[Database]" and "Type=MySQL".
            If sectionEnd < 0 Then
                lines.Add("[" & section & "]")
                sectionEnd = lines.Count
            End If
            lines.Insert(sectionEnd, key & "=" & value)
            File.WriteAllLines(FilePath, lines)
        End Sub

    End Class

End Namespace
