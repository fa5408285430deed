''' <summary>
''' Publishes a race for mobile web pages. drawKobetuGraph saves each runner's chart as a JPEG.
''' WebOutMoble builds an HTML page from four template files, filling placeholders from the shared
''' race values (R_zyo, R_date, R_no, R_name, R_tousuu) and the per-runner arrays. The page links
''' each runner to an image named exactly as drawKobetuGraph saves it, and to a PC page one folder
''' up, so these name patterns must stay in step. Templates are read in the system default encoding
''' and the page is written as UTF-8.
''' </summary>
Module Module35

    '全ての出馬データをwebへの公開データとして出力する
    Public Sub drawKobetuGraph(ByVal writeFolderName As String)
        ' Each pass calls drawGraph(j) and then saves whatever Picture1 holds, so the save must
        ' follow the call.
        For j As Integer = 1 To R_tousuu
            drawGraph(j)
            With frm00Main.Picture1
                If .Image IsNot Nothing Then
                    ' The name is graphJ, then the course code, the two-digit race number and the
                    ' two-digit runner number, so race 5, runner 3 ends in 0503.jpg; every
                    ' backslash in the path, the folder's included, becomes a forward slash.
                    .Image.Save(Replace(writeFolderName + "\graphJ" & F_convertZyoJRA(R_zyo) & Format(R_no, "00") & Format(j, "00") & ".jpg", "\", "/"), System.Drawing.Imaging.ImageFormat.Jpeg)
                End If
            End With
        Next
    End Sub

    Public Sub WebOutMoble()

        Dim webTemp As String

        ' The drive is F_kanriDrive(). Output goes to a yyMMdd folder per race date,
        ' which must already exist because StreamWriter does not create folders.
        Dim writeFolderName As String = F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\" & Format(R_date, "yyMMdd") & "\SP\"
        Dim readFolderName As String = F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\WebMoto\"

        Dim webAll As String

        Dim sw As System.IO.StreamWriter

        ' Index 0 is not used; rows are filled from 1 to R_tousuu, which this array allows up to
        ' 20.
        Dim uma(20) As String

        Dim umaUpperSheet As String

        Using sr = New System.IO.StreamReader(readFolderName + "MobileRace01.txt", System.Text.Encoding.Default)
            While Not sr.EndOfStream
                Dim buff As String = sr.ReadLine()
                ' webAll starts as Nothing, which joins as an empty string, and each line is
                ' prefixed with CRLF, so the text begins with a line break.
                webAll = webAll + vbCrLf + buff
            End While
        End Using


        webAll = Replace(webAll, "zyo01", F_nagoyaName(R_zyo))
        webAll = Replace(webAll, "Rdate", Format(R_date, "M月d日"))
        ' Race numbers appear unpadded here (5 gives "5") but padded in file names ("05").
        webAll = Replace(webAll, "Rno", Format(R_no, "##"))
        webAll = Replace(webAll, "Rinfo", R_name)

        'レース条件表示

        Using sr = New System.IO.StreamReader(readFolderName + "MobileRace02.txt", System.Text.Encoding.Default)
            webTemp = ""
            While Not sr.EndOfStream
                Dim buff As String = ""
                buff = sr.ReadLine()
                webTemp = webTemp + vbCrLf + buff
            End While
        End Using

        For j As Integer = 1 To R_tousuu

            ' Each runner starts from a fresh copy of the row template read from MobileRace02.txt.
            uma(j) = webTemp

            uma(j) = Replace(uma(j), "Uwaku", U_waku(j, 0))
            uma(j) = Replace(uma(j), "Uno", j)

            ' Frame numbers 1 to 8 pick a background and a readable text colour; any other value
            ' leaves both placeholders as they are in the output.
            Select Case U_waku(j, 0)
                Case 1
                    uma(j) = Replace(uma(j), "colorNoUma", "#ffffff")
                    uma(j) = Replace(uma(j), "fontColor", "#000000")
                Case 2
                    uma(j) = Replace(uma(j), "colorNoUma", "#a9a9a9")
                    uma(j) = Replace(uma(j), "fontColor", "#ffffff")
                Case 3
                    uma(j) = Replace(uma(j), "colorNoUma", "#ff0000")
                    uma(j) = Replace(uma(j), "fontColor", "#ffffff")
                Case 4
                    uma(j) = Replace(uma(j), "colorNoUma", "#0000ff")
                    uma(j) = Replace(uma(j), "fontColor", "#ffffff")
                Case 5
                    uma(j) = Replace(uma(j), "colorNoUma", "#ffff00")
                    uma(j) = Replace(uma(j), "fontColor", "#000000")
                Case 6
                    uma(j) = Replace(uma(j), "colorNoUma", "#3cb371")
                    uma(j) = Replace(uma(j), "fontColor", "#ffffff")
                Case 7
                    uma(j) = Replace(uma(j), "colorNoUma", "#ff8c00")
                    uma(j) = Replace(uma(j), "fontColor", "#000000")
                Case 8
                    uma(j) = Replace(uma(j), "colorNoUma", "#ffc0cb")
                    uma(j) = Replace(uma(j), "fontColor", "#000000")
            End Select

            ' A zero index prints as a dash; any other value is rounded to a whole number, so 87.6
            ' gives 88.
            If anaSisuu(j) <> 0 Then
                uma(j) = Replace(uma(j), "anaSisuu", Format(anaSisuu(j), "##0"))
            Else
                uma(j) = Replace(uma(j), "anaSisuu", "-")
            End If

            If spAve(j, 0) <> 0 Then
                uma(j) = Replace(uma(j), "aveSisuu", Format(spAve(j, 0), "##0"))
            Else
                uma(j) = Replace(uma(j), "aveSisuu", "-")
            End If

            uma(j) = Replace(uma(j), "sirusi", sirusi(j))

            uma(j) = uma(j) + vbCrLf

            ' The cell template is set again for every runner, and each past race works on its own
            ' copy.
            umaUpperSheet = "<td class=""table_line""><B><FONT COLOR=""colorNo01"">sisuuHon</FONT><BR><small>sisuu3f</small></B></td>"


            ' Up to five past races are shown, each skipped when its course field is empty, so a
            ' row can hold fewer than five cells.
            For k As Integer = 1 To 5

                If U_zyo(j, k) <> "" Then

                    Dim umaXSheet As String

                    If U_sisuu(j, k) <> 0 Then
                        umaXSheet = Replace(umaUpperSheet, "sisuuHon", Format(U_sisuu(j, k), "##0"))

                        ' Only an index strictly above baseSisuu is blue: with a base of 80, 81 is
                        ' blue and 80 is black.
                        If U_sisuu(j, k) > baseSisuu Then
                            umaXSheet = Replace(umaXSheet, "colorNo01", "#0000cd")
                        Else
                            umaXSheet = Replace(umaXSheet, "colorNo01", "#000000")
                        End If
                        umaXSheet = Replace(umaXSheet, "sisuu3f", Format(U_sisuu3f(j, k), "##0"))
                    Else
                        umaXSheet = Replace(umaUpperSheet, "sisuuHon", "-")
                        umaXSheet = Replace(umaXSheet, "colorNo01", "#000000")
                        umaXSheet = Replace(umaXSheet, "sisuu3f", "-")
                    End If

                    uma(j) = uma(j) & umaXSheet & vbCrLf


                End If

            Next

            ' The runner's text closes its table row after the past-race cells.
            uma(j) = uma(j) & "</TR>" & vbCrLf


            webAll = webAll & vbCrLf & uma(j)

        Next

        ' The table is closed once, after every runner row.
        webAll = webAll & "</table>" & vbCrLf

        '出走表

        Using sr = New System.IO.StreamReader(readFolderName + "MobileRace03.txt", System.Text.Encoding.Default)
            webTemp = ""
            While Not sr.EndOfStream
                Dim buff As String = ""
                buff = sr.ReadLine()
                webTemp = webTemp + vbCrLf + buff
            End While
        End Using
        webAll = webAll & webTemp & vbCrLf


        '出力部分の書き込み
        webTemp = "<p><a name=""graphUno""><img src=""fileNameGraph.jpg"" alt=""""></a>"
        webTemp = webTemp & "<a href=""#syutu"">▲出馬表に戻る</a></p>"

        For j As Integer = 1 To R_tousuu
            webAll = webAll & Replace(webTemp, "fileNameGraph", "graphJ" & F_convertZyoJRA(R_zyo) & Format(R_no, "00") & Format(j, "00")) & vbCrLf
            ' The replace runs over all of webAll, which turns the newly added anchor into graph1,
            ' graph2 and so on; any "Uno" still left from templates 1 or 3 becomes 1 on the first
            ' pass.
            webAll = Replace(webAll, "Uno", j)
        Next

        'グラフ追加

        Using sr = New System.IO.StreamReader(readFolderName + "MobileRace04.txt", System.Text.Encoding.Default)
            webTemp = ""
            While Not sr.EndOfStream
                Dim buff As String = ""
                buff = sr.ReadLine()
                webTemp = webTemp + vbCrLf + buff
            End While
        End Using
        ' PCFileName becomes this page's own file name one folder up, for example
        ' ../J<code>_0303-11R.html for race 11 with a MMdd of 0303.
        webAll = webAll & Replace(webTemp, "PCFileName", "../J" & F_convertZyoJRA(R_zyo) & "_" & Format(R_date, "MMdd") & "-" & Format(R_no, "00") & "R.html")

        ' Append is False, so an existing page for the same race is overwritten.
        sw = New System.IO.StreamWriter(writeFolderName + "J" & F_convertZyoJRA(R_zyo) & "_" & Format(R_date, "MMdd") & "-" & Format(R_no, "00") & "R.html", False, System.Text.Encoding.GetEncoding("UTF-8"))
        sw.WriteLine(webAll)
        sw.WriteLine()
        '閉じる
        sw.Close()

    End Sub

End Module
