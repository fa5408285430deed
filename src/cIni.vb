''' <summary>
''' iniファイル（Jra.ini）の読み書き。GetPrivateProfileString / WritePrivateProfileString と同じ
''' 決まりで、ファイル・セクション・キーが無ければ既定値を返し、書込みは有れば置換え、無ければ追加する。
''' 文字コードはANSI（Shift_JIS）。
''' </summary>
Public Class cIni
    Private strFile As String
    Private Shared ReadOnly encIni As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")

    Public Sub New(ByVal path As String)
        strFile = path
    End Sub

    'キーの値を読む
    Public Function GetIniString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        ' Every call reads the whole file again, so a value written by SetIniString or by another
        ' program is seen on the next read.
        Dim lines As List(Of String) = ReadLines()
        Dim i As Integer = FindKey(lines, section, key)
        If i < 0 Then Return defaultValue
        ' The value is everything after the first "=" on the line, trimmed: the line "key = a=b "
        ' gives "a=b".
        Return lines(i).Substring(lines(i).IndexOf("=") + 1).Trim()
    End Function

    'キーの値を書く（セクション・キーが無ければ追加）
    Public Sub SetIniString(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As List(Of String) = ReadLines()
        Dim i As Integer = FindKey(lines, section, key)
        If i >= 0 Then
            ' A found line is replaced by key=value using the key as passed, so the key's original
            ' spacing and letter case are lost.
            lines(i) = key & "=" & value
        Else
            Dim s As Integer = FindSection(lines, section)
            If s < 0 Then
                ' A missing section is appended at the end of the file together with its one key.
                lines.Add("[" & section & "]")
                lines.Add(key & "=" & value)
            Else
                '次のセクションの前（空行は飛ばす）に入れる
                Dim e As Integer = s + 1
                Do While e < lines.Count AndAlso Not lines(e).Trim().StartsWith("[")
                    e = e + 1
                Loop
                ' Steps back over blank lines so the new key joins the section's last entry. For
                ' the lines [A], x=1, "", [B], e stops at 3 ([B]) and steps back to 2, giving [A],
                ' x=1, key=value, "", [B].
                Do While e > s + 1 AndAlso lines(e - 1).Trim() = ""
                    e = e - 1
                Loop
                lines.Insert(e, key & "=" & value)
            End If
        End If
        ' The whole file is rewritten in Shift_JIS with CRLF after each line; ReadLines drops
        ' trailing line ends, so they do not pile up.
        System.IO.File.WriteAllText(strFile, String.Join(vbCrLf, lines) & vbCrLf, encIni)
    End Sub

    Private Function ReadLines() As List(Of String)
        Dim lines As New List(Of String)
        If System.IO.File.Exists(strFile) Then
            ' Turning CRLF into LF lets LF-only files split as well, and trimming trailing LFs
            ' keeps an empty file from giving one blank line.
            Dim txt As String = System.IO.File.ReadAllText(strFile, encIni).Replace(vbCrLf, vbLf).TrimEnd(ControlChars.Lf)
            If txt <> "" Then lines.AddRange(txt.Split(ControlChars.Lf))
        End If
        Return lines
    End Function

    Private Function FindSection(ByVal lines As List(Of String), ByVal section As String) As Integer
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = lines(i).Trim()
            ' Section names match with case ignored and surrounding spaces trimmed, so "[ Main ]"
            ' is found for "main".
            If t.StartsWith("[") AndAlso t.EndsWith("]") AndAlso String.Equals(t.Substring(1, t.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Private Function FindKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String) As Integer
        Dim s As Integer = FindSection(lines, section)
        If s < 0 Then Return -1
        For i As Integer = s + 1 To lines.Count - 1
            Dim t As String = lines(i).Trim()
            ' The search stops at the next header, so a key above the first header can never be
            ' found.
            If t.StartsWith("[") Then Exit For
            Dim p As Integer = t.IndexOf("=")
            ' The test p > 0 skips lines that have no "=" or start with it; when a key appears
            ' twice, the first one wins for both reading and writing.
            If p > 0 AndAlso String.Equals(t.Substring(0, p).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
        Next
        Return -1
    End Function
End Class
