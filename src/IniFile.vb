''' <summary>
''' Reads and writes INI files as Windows' profile-string functions do, in managed code.
''' </summary>
Module IniFile

    ''' <summary>
    ''' Returns the value of key in [section], or defaultValue when the file, the section or the key
    ''' is missing. Names are matched without regard to case.
    ''' </summary>
    Public Function ReadIni(ByVal fileName As String, ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        If Not File.Exists(fileName) Then Return defaultValue
        Dim lines() As String = File.ReadAllLines(fileName, Encoding.Default)
        Dim i As Integer = FindKey(lines, section, key, 0)
        If i < 0 Then Return defaultValue
        Return lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
    End Function

    ''' <summary>
    ''' Sets key=value in [section]: replaces the key's value, else adds the key at the end of the
    ''' section, else adds the section at the end of the file.
    ''' </summary>
    Public Sub WriteINI(ByVal section As String, ByVal key As String, ByVal value As String, ByVal fileName As String)
        Dim lines As New List(Of String)(File.ReadAllLines(fileName, Encoding.Default))
        Dim sectionEnd As Integer = -1
        Dim i As Integer = FindKey(lines, section, key, sectionEnd)
        If i >= 0 Then
            lines(i) = key & "=" & value
        ElseIf sectionEnd >= 0 Then
            lines.Insert(sectionEnd, key & "=" & value)
        Else
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        End If
        File.WriteAllBytes(fileName, Encoding.Default.GetBytes(String.Join(vbCrLf, lines.ToArray()) & vbCrLf))
    End Sub

    ''' <summary>
    ''' Returns the line of key in [section], or -1; sectionEnd becomes the line after the section's
    ''' last non-blank line, and stays as given when there is no such section.
    ''' </summary>
    Private Function FindKey(ByVal lines As IList(Of String), ByVal section As String, ByVal key As String, ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        For i As Integer = 0 To lines.Count - 1
            Dim line As String = lines(i).Trim()
            If line.StartsWith("[") And line.EndsWith("]") Then
                inSection = String.Equals(line.Trim("["c, "]"c).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = i + 1
            ElseIf inSection And line <> String.Empty Then
                sectionEnd = i + 1
                If line.Contains("=") AndAlso String.Equals(line.Substring(0, line.IndexOf("="c)).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function
End Module
