Imports System.Net
Imports System.Text

Module Module1

    '========================================================================================
    'サブ名:FunWebReadHtml
    'パス:frm00_main > Module1
    '処理概要:ネット上のデータを複数回にわたり取得する
    'パラメタ:(I)sUrl     :読みたいネット上のアドレス名
    '         (I)LonReTry :リトライ回数
    'リターン:取得成功時True
    '備考:
    '========================================================================================

    Public Function FunWebReadHtml(ByVal sUrl As String, ByVal LonReTry As Integer, _
                                   ByVal strEncode As String) As Boolean ' 文字エンコード追加

        ' Counts failed attempts; the loop stops once it passes LonReTry, so LonReTry = 3 allows
        ' up to four downloads (counts 0, 1, 2 and 3).
        Dim LonCount As Integer 'LonCountはループの回数を記録する変数

        Do
            strHtml = FunWebRead(sUrl, strEncode)
            ' FunWebRead returns "err" when the download raises any error, so that marker and an
            ' empty page both count as a failure and lead to another try.
            If strHtml = "err" Or strHtml = "" Then
            Else
                GoTo ReadOk
            End If
            LonCount = LonCount + 1
        Loop Until LonCount > LonReTry
        FunWebReadHtml = False
        ' The parse step below runs on failure too, on whatever the last attempt left in strHtml,
        ' so strMotoTxt is rebuilt either way and only the Boolean result tells the caller what
        ' happened.
        GoTo HtmlChange

ReadOk:
        FunWebReadHtml = True
HtmlChange:
        Call subHtmlChange() 'Web読み込み後変更処理
    End Function

    'webClintでサーバーに問い合わせて取得する
    Private Function FunWebRead(ByVal sUrl As String, ByVal strEncode As String) As String

        ' An unknown encoding name, a bad address or a network error all jump to err1.
        On Error GoTo err1

        Dim wc As New System.Net.WebClient
        wc.Encoding = System.Text.Encoding.GetEncoding(strEncode)
        FunWebRead = wc.DownloadString(sUrl)

        wc.Dispose()

        Exit Function
err1:
        wc.Dispose()
        Return "err"
    End Function

    'Htmlタグ解析処理
    'ver1.7対応
    Public Sub subHtmlChange()
        Dim i As Integer, j As Integer, k As Integer, L As Integer
        Dim tmpA As String
        Dim MaxLineSu As Integer
        Dim bchar As Integer

        Dim StartPoint As Integer

        ' Rows 1 to 600 of strMotoTxt each get one table row: column 0 holds its raw HTML and
        ' columns 1 to 60 its cells; row 0 is only cleared.
        MaxLineSu = 600

        '変数初期化
        For k = 0 To MaxLineSu
            For L = 0 To 60
                strMotoTxt(k, L) = ""
            Next L
        Next k

        strHtml = Replace(strHtml, vbCrLf, "") & "" '改行コード削除 (Replace returns Nothing for an empty page)
        ' With every line break gone the tag scans below see the page as one line, so a tag split
        ' across lines in the source still matches.
        strHtml = strHtml.Replace(vbCr, "").Replace(vbLf, "") '条件:改行が入ったデータがあるように感じるため

        bchar = Len(strHtml)
        StartPoint = 1 '検索スタート位置
        j = 1

        'テーブル行毎に取得
        For k = 1 To MaxLineSu
            ' Each pass over k resumes at StartPoint, just past the previous closing tag, and only
            ' the all-upper and all-lower spellings match. Example: "<tr><td>A</td></tr>" gives
            ' the row text "<tr><td>A</td>".
            For i = StartPoint To bchar
                tmpA = Mid(strHtml, i, 5)
                If tmpA = "</TR>" Or tmpA = "</tr>" Then
                    j = i
                    ' A closing tag at the very start of the search leaves this row empty and
                    ' StartPoint where it was.
                    If j <= StartPoint Then Exit For
                    strMotoTxt(k, 0) = Mid(strHtml, StartPoint, j - StartPoint)
                    StartPoint = i + 5
                    Exit For
                End If
            Next i
        Next k

        'ver1.7ループなし
        For k = 1 To MaxLineSu
            If strMotoTxt(k, 0) <> "" Then
                bchar = Len(strMotoTxt(k, 0))
                StartPoint = 1 '検索スタート位置
                j = 1
                ' Up to 60 cells per row are cut at each "</TD>" or "</td>"; further cells are
                ' dropped.
                For L = 1 To 60
                    For i = StartPoint To bchar
                        tmpA = Mid(strMotoTxt(k, 0), i, 5)
                        If tmpA = "</TD>" Or tmpA = "</td>" Then
                            j = i
                            ' A closing tag right at StartPoint does not end a cell: the scan goes
                            ' on to the next one, and the skipped tag stays in the stored text for
                            ' the stripping step to remove.
                            If j > StartPoint Then
                                strMotoTxt(k, L) = Mid(strMotoTxt(k, 0), StartPoint, j - StartPoint)
                                StartPoint = i + 5
                                Exit For
                            End If
                        End If
                    Next i
                Next L
            End If
        Next k

        Dim wStr As String
        'ver1.7ループなし
        For k = 1 To MaxLineSu
            For L = 1 To 60
                If strMotoTxt(k, L) <> "" Then
                    wStr = strMotoTxt(k, L)
                    strMotoTxt(k, L) = ""
                    bchar = Len(wStr)
                    For i = 1 To bchar
                        tmpA = Mid(wStr, i, 1)
                        ' Text after every ">" up to the next "<" is appended, so tags vanish and
                        ' the pieces join. Example: "<td>12<br>3" becomes "123".
                        If tmpA = ">" Then
                            For j = 1 To bchar
                                tmpA = Mid(wStr, i + j, 1)
                                If tmpA = "<" Then
                                    Exit For
                                Else
                                    strMotoTxt(k, L) = strMotoTxt(k, L) & tmpA
                                End If
                            Next j
                        End If
                    Next i
                End If
            Next L
        Next k

        'ver1.7ループなし
        For k = 1 To MaxLineSu
            For L = 1 To 60
                ' Removes the spaces left around the text, e.g. "<td> 5 " ends as "5".
                If Not IsNothing(strMotoTxt(k, L)) Then
                    strMotoTxt(k, L) = strMotoTxt(k, L).Trim()
                End If
            Next L
        Next k
    End Sub

End Module
