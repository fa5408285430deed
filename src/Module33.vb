' Publishes the race held in the global R_ fields, sirusi, U_name and related arrays. FreeWeb
' renders images and a PDF through helper routines, copies the PDF into the website tree, prepends
' a link to a running fragment list, rebuilds free.html from four fragment files, and then writes
' social-media text. modTwitterZenba and modTwitter fill text templates by plain placeholder
' replacement and save screenshots of frm00Main tabs through outForm01MainToJpeg, which relies on
' drawChildrenToBitmap. The module field UnoRank is shared state that each of those two subs
' refills from sirusi before reading it, and FreeWeb saves its own message outside the
' TwitterZenba folder before calling modTwitterZenba, which empties that folder.
Imports System.IO
Module Module33
    ''' <summary>
    ''' Slots 1 to 4 hold the horse numbers carrying ◎, ○, ▲ and △. Slots 0 and 5 are never written,
    ''' and a slot stays 0 when no runner has that mark.
    ''' </summary>
    Dim UnoRank(5) As Integer


#Region "無料競馬予想変換"
    ''' <summary>
    ''' Runs the whole free-prediction publication for one race in a fixed order: images, PDF, PDF
    ''' copy, HTML list and page, message files and screenshots via modTwitterZenba, then merging
    ''' the messages and closing frm02Kanri.
    ''' </summary>
    Sub FreeWeb()
        Dim outFileName As String
        Dim outFileNameFULLPATH As String
        Dim FooBukidasi As String
        Dim strFirstFile As String


        frm02Kanri.cmbInstaHyodai.Text = "表題無し"

        ' The date as yyMMdd plus the F_convertZyoJRA result names both the published PDF and the
        ' link written below; for 12 September 2019 the name begins "190912".
        FooBukidasi = Format(R_date, "yyMMdd") & F_convertZyoJRA(R_zyo)
        outFileName = FooBukidasi & ".pdf"

        IO.Directory.CreateDirectory(F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\PDF")
        IO.Directory.CreateDirectory(F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\PDF\出力")
        IO.Directory.CreateDirectory(F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\" & Format(R_date, "yyMMdd"))    'pdfZyoCreat の出力先

        ' Dir returns the first matching file name, or an empty string when the folder holds none.
        ' Kill with a wildcard raises an error when nothing matches, so it runs only if at least
        ' one file is found.
        strFirstFile = Dir(F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\PDF\出力\*.*")
        If Len(strFirstFile) > 1 Then
            Kill(F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\PDF\出力\*.*")
        End If

        'PDFの画像を作る(３）
        outJpegBacyu(F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\PDF\出力\bacyu" & Format(R_no, "00") & ".jpg")

        '馬場図
        drawAllGraph02(F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\PDF\出力\graph" & Format(R_no, "00") & ".jpg", 1)

        ' A second graph image, with a "-2" suffix and page argument 2, is drawn only for more
        ' than nine runners; with 12 runners in race 5 the files are graph05.jpg and
        ' graph05-2.jpg.
        If R_tousuu > 9 Then
            drawAllGraph02(F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\PDF\出力\graph" & Format(R_no, "00") & "-2.jpg", 2)

        End If

        'PDFを作る
        pdfZyoCreat(R_date, R_zyo, R_no, R_no, R_no)


        Dim outFileName2 As String
        Dim outFileNameFULLPATH2 As String
        Dim FooFolderName As String
        Dim FooFileFullPath As String

        Dim strFile As String
        Dim tarFile As String
        Dim strAll As String
        Dim sw1 As StreamWriter


        ' Maps the venue text to the romanized prefix of the PDF file name looked up below. Any
        ' other R_zyo value leaves FooFolderName empty, so the file name then starts with the date
        ' alone.
        Select Case R_zyo
            Case "Ｊ札幌"
                FooFolderName = "Jsaxtuporo"
            Case "Ｊ函館"
                FooFolderName = "Jhakodate"
            Case "Ｊ福島"
                FooFolderName = "Jhukusima"
            Case "Ｊ新潟"
                FooFolderName = "Jniigata"
            Case "Ｊ東京"
                FooFolderName = "Jtokyo"
            Case "Ｊ中山"
                FooFolderName = "Jnakayama"
            Case "Ｊ中京"
                FooFolderName = "Jcyuukyou"
            Case "Ｊ京都"
                FooFolderName = "Jkyoto"
            Case "Ｊ阪神"
                FooFolderName = "Jhansin"
            Case "Ｊ小倉"
                FooFolderName = "Jkokura"

        End Select

        ' For R_date 12 September 2019 at "Ｊ東京" and any race after the first, the source is
        ' ...\認証\190912\Jtokyo190912-LastR.pdf.
        tarFile = F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\" & Format(R_date, "yyMMdd") & "\" & FooFolderName & Format(R_date, "yyMMdd") & "-LastR.pdf"
        ' 1R は pdfZyoCreat が "-LastR" の付かない名前で書く
        If R_no = 1 Then tarFile = Replace(tarFile, "-LastR", "")
        ' The copy is named after FooBukidasi, so the link written into the HTML fragment below
        ' resolves to it under freejra/ next to free.html.
        strFile = F_kanriDrive() & "\VB\NewHP\freejra\" & outFileName

        My.Computer.FileSystem.CopyFile( _
    tarFile, strFile, _
    Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
    Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)

        '-------------------HTML修正--------------------------
        'motoHTML
        Dim FooStr As String

        ' A sample snippet whose example values act as placeholders: the link target, venue, date
        ' and title text are each swapped below, so these literals must stay exactly as the
        ' Replace calls expect.
        FooStr = "<p>浦和競馬予想：9/12 オーバルスプリントJpn3</a>  " & vbNewLine & _
"<a href='freejra/19091218.pdf'><img src='images/pdfdown.jpg' border='0' alt='PDF' width=30>PDF出走表・指数グラフはこちら</a></p>"


        ' Each Replace starts at position 1, and a count of -1 replaces every occurrence. The date
        ' text "9/12" does not occur inside "19091218", so the link target and the shown date are
        ' swapped independently.
        FooStr = Replace(FooStr, "19091218", FooBukidasi, 1, -1)       'PDFへのリンク
        FooStr = Replace(FooStr, "浦和", R_zyo, 1, -1)       '競馬場名を入れ替え
        FooStr = Replace(FooStr, "9/12", Format(R_date, "M/d"), 1, -1)       '日付を入れ替え
        FooStr = Replace(FooStr, "オーバルスプリントJpn3", frm02Kanri.txtInstHyoudai.Text, 1, -1)       '表題を入れ替え


        Dim FooK As String
        Dim FooK1 As String
        Dim FooAll As String


        Dim FooMoto1 As String


        ' Rebuilds the existing list with a newline before every line, so FooK starts with an
        ' empty line. FooK begins as Nothing, which string concatenation treats as empty.
        Using srK As New StreamReader(F_kanriDrive() & "\VB\Shop\motoTxt\freeMotoIndex04.txt", System.Text.Encoding.Default)       'モトファイル読み込み
            Do Until srK.EndOfStream = True

                FooMoto1 = srK.ReadLine()
                FooK = FooK & vbNewLine & FooMoto1
            Loop
        End Using
        ' The new entry goes in front, so the list in freeMotoIndex04.txt runs newest first and
        ' grows by one entry on each run.
        FooK = FooStr & vbNewLine & FooK


        ' Rewritten in UTF-16 ("Unicode"), which writes a byte-order mark. The StreamReader
        ' constructors used here detect such marks, so later reads that pass Encoding.Default
        ' still decode the file correctly.
        Dim swKI As New StreamWriter(F_kanriDrive() & "\VB\Shop\motoTxt\freeMotoIndex04.txt", False, System.Text.Encoding.GetEncoding("Unicode"))

        swKI.WriteLine(FooK)
        swKI.WriteLine()
        swKI.Close()

        '対象文字列の読み込み
        'まとめてindexhtmへ--------------------------------

        'まとめる文字列の読み込み
        Dim FooM1 As String
        Dim FooM2 As String
        Dim FooM3 As String

        strAll = ""

        ' free.html is assembled from freeMotoIndex01 through 04 in that order, so the list just
        ' updated always forms the last part of the page, and the page is regenerated whole rather
        ' than edited.
        Using sr2 As New StreamReader(F_kanriDrive() & "\VB\Shop\motoTxt\freeMotoIndex01.txt", System.Text.Encoding.Default)       'モトファイル読み込み
            Do Until sr2.EndOfStream = True

                FooM1 = sr2.ReadLine()
                strAll = strAll & vbNewLine & FooM1
            Loop
        End Using

        Using sr1S As New StreamReader(F_kanriDrive() & "\VB\Shop\motoTxt\freeMotoIndex02.txt", System.Text.Encoding.Default)       'モトファイル読み込み
            Do Until sr1S.EndOfStream = True

                FooM1 = sr1S.ReadLine()
                strAll = strAll & vbNewLine & FooM1
            Loop
        End Using


        Using sr1c As New StreamReader(F_kanriDrive() & "\VB\Shop\motoTxt\freeMotoIndex03.txt", System.Text.Encoding.Default)       'モトファイル読み込み
            Do Until sr1c.EndOfStream = True

                FooM1 = sr1c.ReadLine()
                strAll = strAll & vbNewLine & FooM1
            Loop
        End Using

        Using sr3 As New StreamReader(F_kanriDrive() & "\VB\Shop\motoTxt\freeMotoIndex04.txt", System.Text.Encoding.Default)       'モトファイル読み込み
            Do Until sr3.EndOfStream = True

                FooM1 = sr3.ReadLine()
                strAll = strAll & vbNewLine & FooM1
            Loop
        End Using
        '書き込み処理
        Dim CgiHtml As StreamWriter = New StreamWriter(F_kanriDrive() & "\VB\NewHP\free.html", False, System.Text.Encoding.GetEncoding("UTF-8"))
        CgiHtml.WriteLine(strAll)

        CgiHtml.WriteLine()
        CgiHtml.Close()

        '------------------- twitter，インスタグラムメッセージ-------------
        DeleteFolder(F_kanriDrive() & "\VB\Shop\TwitterZenba")
        ' DeleteFolder removes only the files and returns False without raising when the folder is
        ' missing. CreateDirectory then makes sure the folder exists and leaves an existing one
        ' untouched.
        IO.Directory.CreateDirectory(F_kanriDrive() & "\VB\Shop\TwitterZenba")    '通常見込みフォルダ

        'まとめる文字列の読み込み
        Dim FooZ1 As String
        Dim FooZ2 As String
        Dim FooZ3 As String

        strAll = ""

        Using sr1Z As New StreamReader(F_kanriDrive() & "\VB\Shop\motoTxt\zyuusyouTwitterMoto.txt", System.Text.Encoding.Default)       'モトファイル読み込み
            Do Until sr1Z.EndOfStream = True

                FooZ1 = sr1Z.ReadLine()
                strAll = strAll & vbNewLine & FooZ1
            Loop
        End Using
        'Twitter

        strAll = Replace(strAll, "keibazyo", R_zyo, 1, -1)       'keibazyo
        ' Template placeholders are replaced literally wherever they occur: with the venue, the
        ' title typed in frm02Kanri, the date as M/d (9/12), and the race number with R appended
        ' (11R).
        strAll = Replace(strAll, "Racename", frm02Kanri.txtInstHyoudai.Text, 1, -1)
        strAll = Replace(strAll, "R_date", Format(R_date, "M/d"), 1, -1)       'R_date

        strAll = Replace(strAll, "R_no", R_no & "R", 1, -1)

        '書き込み処理
        Dim CgiZenba As StreamWriter = New StreamWriter(F_kanriDrive() & "\VB\Shop\TwitterZenba\ZenbaOut.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        CgiZenba.WriteLine(strAll)
        CgiZenba.WriteLine()
        CgiZenba.Close()


        ' The same text is parked in the Temp folder because modTwitterZenba, called below,
        ' deletes every file in TwitterZenba, including the ZenbaOut.txt just written.
        CgiZenba = New StreamWriter(F_kanriDrive() & "\VB\Shop\Temp\TempFreePDF.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        CgiZenba.WriteLine(strAll)

        CgiZenba.WriteLine()
        CgiZenba.Close()

        tarFile = F_kanriDrive() & "\VB\NewHP\images\softjra.jpg"
        strFile = F_kanriDrive() & "\VB\Shop\TwitterZenba\soft.jpg"
        My.Computer.FileSystem.CopyFile( _
    tarFile, strFile, _
    Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
    Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)

        ' Regenerates the TwitterZenba folder from scratch. Afterwards ZenbaOut.txt holds only the
        ' template-based race message, and soft.jpg is gone.
        modTwitterZenba()

        '--------------書き込み注意
        Dim Foo1 As String
        Dim Foo2 As String
        Dim Foo3 As String
        Foo3 = ""
        ' TempFreePDF.txt and the new ZenbaOut.txt were written with UTF-8 byte-order marks, which
        ' these readers detect, so the Default encoding argument does not change how they decode.
        Using sr1 As New StreamReader(F_kanriDrive() & "\VB\Shop\Temp\TempFreePDF.txt", System.Text.Encoding.Default)       'ランク馬が読み込む
            Do Until sr1.EndOfStream = True
                Foo1 = sr1.ReadLine()
                Foo3 = Foo3 & vbNewLine & Foo1
            Loop
        End Using

        Foo2 = ""
        Using sr1 As New StreamReader(F_kanriDrive() & "\VB\Shop\TwitterZenba\ZenbaOut.txt", System.Text.Encoding.Default)       'ランク馬が読み込む
            Do Until sr1.EndOfStream = True
                Foo1 = sr1.ReadLine()
                Foo2 = Foo2 & vbNewLine & Foo1
            Loop
        End Using
        strAll = ""
        strAll = Foo3 & vbNewLine & Foo2


        '書き込み処理
        CgiHtml = New StreamWriter(F_kanriDrive() & "\VB\Shop\TwitterZenba\ZenbaOut.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        ' The final ZenbaOut.txt is the free-PDF message from the parked copy followed by the race
        ' message from modTwitterZenba. Each part keeps the leading newline added while it was
        ' read.
        CgiHtml.WriteLine(strAll)
        CgiHtml.WriteLine()
        CgiHtml.Close()


        tarFile = F_kanriDrive() & "\VB\NewHP\images\softjra.jpg"
        strFile = F_kanriDrive() & "\VB\Shop\TwitterZenba\soft.jpg"

        ' Copied a second time because modTwitterZenba's folder clearing removed the copy made
        ' before it ran.
        My.Computer.FileSystem.CopyFile( _
    tarFile, strFile, _
    Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
    Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)


        ' Closing frm02Kanri comes after every read of txtInstHyoudai above, which the message
        ' text depends on.
        frm00Main.butKanri.Visible = True
        frm02Kanri.Close()

        '-------------------------------------------


    End Sub
#End Region


#Region "通常用TwitterMessage"
    ''' <summary>
    ''' Builds the TwitterZenba folder from scratch. It holds a screenshot of tab 2, graph
    ''' screenshots named by mark and by horse number, and two filled templates: ZenbaOut.txt and
    ''' outInstagram.txt.
    ''' </summary>
    Sub modTwitterZenba()
        Dim strFile As String
        Dim FooFileIn As String
        Dim FooFileOut As String
        Dim Foo1 As String
        Dim Foo2 As String
        Dim Foo3 As String

        Dim strAll As String
        Dim tarFile As String
        Dim FooBukidasi As String
        Dim FooJyobaisyu As String
        Dim FooKyori As String
        Dim FooKou As String
        Dim FooShiba As String
        Dim Tenkou As String
        Dim FooMjyo As String
        Dim sw1 As StreamWriter
        Dim sr1 As StreamReader

        Dim sr As StreamReader
        Dim sw As StreamWriter
        Dim ln As String
        Dim tarRow As Integer
        Dim tarColumn As Integer
        Dim sp As Integer '予想指数空欄指定用
        Dim J As Integer
        Dim i As Integer
        Dim K As Integer
        Dim L As Integer
        Dim Flist(5) As String


        FooBukidasi = Format(R_date, "yyMMdd") & R_zyo & Format(R_no, "00")

        ' Every file already in the folder is deleted here, including anything FreeWeb copied or
        ' wrote there before calling this sub.
        DeleteFolder(F_kanriDrive() & "\VB\Shop\TwitterZenba")
        IO.Directory.CreateDirectory(F_kanriDrive() & "\VB\Shop\TwitterZenba")    '通常見込みフォルダ
        '----------------------------------------------------------

        '勝ちユニーク予想システムの馬番を返す
        ' Emptied first, so that a mark no runner of this race holds names no horse of an earlier race.
        ReDim UnoRank(5)
        ' Scans horses 1 to R_tousuu; if two horses share a mark, the later horse number wins the
        ' slot. Example: sirusi(3) = "◎" and sirusi(7) = "○" give UnoRank(1) = 3 and UnoRank(2) =
        ' 7.
        For K = 1 To R_tousuu
            Select Case sirusi(K)
                Case "◎"
                    UnoRank(1) = K
                Case "○"
                    UnoRank(2) = K
                Case "▲"
                    UnoRank(3) = K
                Case "△"
                    UnoRank(4) = K
            End Select
        Next K
        '-------------------------------------------------------------
        '本命指数
        frm00Main.tab01.SelectedIndex = 2
        ' The capture shows whichever tab is selected, so the tab is switched before each capture;
        ' outForm01MainToJpeg adds the .jpg extension.
        outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\01-00sisuu")

        'guraph
        frm00Main.tab01.SelectedIndex = 1
        ' drawGraph(J) runs before the captures so that the graph tab shows horse J. A marked
        ' horse is captured twice: once under a mark prefix from 02 (◎) to 08 (☆), and once in the
        ' 10- series. An unmarked horse gets only the 10- file.
        For J = 1 To R_tousuu
            Call drawGraph(J)
            Select Case sirusi(J)

                Case "◎"
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\02-15guraph" & J)
                Case "○"
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\03-30guraph" & J)
                Case "▲"
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\04-45guraph" & J)
                Case "△"
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\05-00guraph" & J)
                Case "×"
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\06-15guraph" & J)
                Case "★"
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\07-30guraph" & J)
                Case "☆"
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\08-45guraph" & J)
            End Select

            ' The 10- name carries the horse number and a suffix that cycles 10, 20, 30, 40, 50,
            ' 00 with the horse number. Horse 8 gives 10-8-20guraph8.jpg, and horses above 18
            ' match no case, so they get no image in this series.
            Select Case J    '-----------１〜５で対戦馬
                Case 1, 7, 13
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\10-" & J & "-10guraph" & J)
                Case 2, 8, 14
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\10-" & J & "-20guraph" & J)
                Case 3, 9, 15
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\10-" & J & "-30guraph" & J)
                Case 4, 10, 16
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\10-" & J & "-40guraph" & J)
                Case 5, 11, 17
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\10-" & J & "-50guraph" & J)
                Case 6, 12, 18
                    outForm01MainToJpeg(F_kanriDrive() & "\VB\Shop\TwitterZenba\10-" & J & "-00guraph" & J)
            End Select
        Next J
        '-----------------------------------------------

        Dim Guma As String
        Dim Ganma() As String
        Dim L1 As Integer
        FooShiba = ""


        ReDim Ganma(5)
        For L1 = 0 To 3
            Ganma(L1) = frm00Main.gridBunseki.Item(1, L1).Value

            FooShiba = FooShiba & " " & sirusi(CInt(Ganma(L1))) & Ganma(L1) & "番" & U_name(CInt(Ganma(L1))) & frm00Main.gridBunseki.Item(8, L1).Value

        Next L1
        '''''''''''''''''''''''''''''
        'kyori
        FooKyori = frm00Main.cmbKyori.Text

        '-------------------------------------------------------

        Using srTW As New StreamReader(F_kanriDrive() & "\VB\Shop\motoTxt\JraTwitterMotoZen.txt", System.Text.Encoding.Default)       'ランク馬が読み込む
            Do Until srTW.EndOfStream = True
                FooMjyo = srTW.ReadLine()
                strAll = strAll & vbNewLine & FooMjyo
            Loop
        End Using

        'JraTwitterMoto.txtを丸写しして都][合のいい部分をreplace


        For i = 1 To 4

            ' The first four marks fill zyoUma1 to zyoUma4 with the mark, the horse number and at
            ' most five characters of U_name. They fill ave1 to ave4 with spAve02(horse, 0)
            ' formatted as "##", so 57.6 becomes 58. When no horse holds a mark, UnoRank(i) stays
            ' 0, and entry 0 of each array is used.
            strAll = Replace(strAll, "zyoUma" & i, sirusi(UnoRank(i)) & UnoRank(i) & "番" & Mid(U_name(UnoRank(i)), 1, 5), 1, -1)       '
            strAll = Replace(strAll, "ave" & i, Format(spAve02(UnoRank(i), 0), "##"), 1, -1)       '
        Next i


        ' "名古" gets a full venue name. Every other R_zyo has "競馬" appended, without the "場" that
        ' the Instagram text below adds.
        If R_zyo = "名古" Then
            strAll = Replace(strAll, "keibazyo", "名古屋競馬場", 1, -1)       'keibazyo
        Else
            strAll = Replace(strAll, "keibazyo", R_zyo & "競馬", 1, -1)       'keibazyo
        End If

        If R_zyo = "名古" Then
            strAll = Replace(strAll, "hasyuzyo", "名古屋競馬", 1, -1)       'keibazyo
        Else
            strAll = Replace(strAll, "hasyuzyo", R_zyo & "競馬", 1, -1)       'keibazyo
        End If
        strAll = Replace(strAll, "Tardate", Format(R_date, "M月d日"), 1, -1)       'keibazyo
        strAll = Replace(strAll, "Rno", R_no & "R", 1, -1)       'keibazyo
        strAll = Replace(strAll, "raceName", frm02Kanri.txtInstHyoudai.Text, 1, -1)       'keibazyo
        ' Removes every full-width Ｊ from the whole message. This strips the prefix from venue
        ' values such as "Ｊ東京" inserted above, and also any Ｊ in horse names or the title.
        strAll = Replace(strAll, "Ｊ", "", 1, -1)       'Jyu
        Dim FooUma As String


        '予想の背景　本命バージョン


        For i = 1 To R_tousuu
            ' An unmarked horse shows "‐" where the mark would be.
            If sirusi(i) <> "" Then
                FooUma = sirusi(i)
            Else
                FooUma = "‐"
            End If
            ' Each mark placeholder, tarUma01 to tarUma07, is filled by the lowest-numbered horse
            ' with that mark, because Replace consumes every occurrence and a later horse with the
            ' same mark finds none left. Example: horse 5 marked ▲ with anaSisuu 63.4 gives "■5番",
            ' then the name, then " 予想印▲ 予想指数63".
            Select Case sirusi(i)
                Case "◎"
                    strAll = Replace(strAll, "tarUma01", "■" & i & "番" & Mid(U_name(i), 1, 5) & " 予想印" & FooUma & " 予想指数" & Format(anaSisuu(i), "###"), 1, -1)       '本命馬
                Case "○"
                    strAll = Replace(strAll, "tarUma02", "■" & i & "番" & Mid(U_name(i), 1, 5) & " 予想印" & FooUma & " 予想指数" & Format(anaSisuu(i), "###"), 1, -1)       '本命馬
                Case "▲"
                    strAll = Replace(strAll, "tarUma03", "■" & i & "番" & Mid(U_name(i), 1, 5) & " 予想印" & FooUma & " 予想指数" & Format(anaSisuu(i), "###"), 1, -1)       '本命馬
                Case "△"
                    strAll = Replace(strAll, "tarUma04", "■" & i & "番" & Mid(U_name(i), 1, 5) & " 予想印" & FooUma & " 予想指数" & Format(anaSisuu(i), "###"), 1, -1)       '本命馬
                Case "×"
                    strAll = Replace(strAll, "tarUma05", "■" & i & "番" & Mid(U_name(i), 1, 5) & " 予想印" & FooUma & " 予想指数" & Format(anaSisuu(i), "###"), 1, -1)       '本命馬
                Case "★"
                    strAll = Replace(strAll, "tarUma06", "■" & i & "番" & Mid(U_name(i), 1, 5) & " 予想印" & FooUma & " 予想指数" & Format(anaSisuu(i), "###"), 1, -1)       '本命馬
                Case "☆"
                    strAll = Replace(strAll, "tarUma07", "■" & i & "番" & Mid(U_name(i), 1, 5) & " 予想印" & FooUma & " 予想指数" & Format(anaSisuu(i), "###"), 1, -1)       '本命馬
            End Select
            ' Appends one summary line per horse after the template, using up to ten characters of
            ' U_name, so the message ends with every runner in horse-number order.
            strAll = strAll & vbNewLine & FooUma & i & "番" & Mid(U_name(i), 1, 10) & " 予想指数" & Format(anaSisuu(i), "###")

            ' tarUmaNo01, tarUmaNo02 and so on are keyed by the two-digit horse number;
            ' placeholders above R_tousuu stay in the text unreplaced.
            strAll = Replace(strAll, "tarUmaNo" & Format(i, "00"), "■" & i & "番" & Mid(U_name(i), 1, 5) & " 予想印" & FooUma & " 予想指数" & Format(anaSisuu(i), "###"), 1, -1)       '本命馬

        Next i

        Dim CgiTwitter As StreamWriter = New StreamWriter(F_kanriDrive() & "\VB\Shop\TwitterZenba\ZenbaOut.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        CgiTwitter.WriteLine(strAll)

        CgiTwitter.WriteLine()
        CgiTwitter.Close()
        '---------------------------------------------------------------------------------

        strAll = ""
        ' The Instagram text follows the same steps, but with full U_name values, "競馬場" after the
        ' venue, and R_name as the race title instead of the frm02Kanri title.
        Using srTW2 As New StreamReader(F_kanriDrive() & "\VB\Shop\motoTxt\JraInstagramMotoZen.txt", System.Text.Encoding.Default)       'ランク馬が読み込む
            Do Until srTW2.EndOfStream = True
                FooMjyo = srTW2.ReadLine()
                strAll = strAll & vbNewLine & FooMjyo
            Loop
        End Using

        'JraTwitterMoto.txtを丸写しして都][合のいい部分をreplace


        For i = 1 To 4
            strAll = Replace(strAll, "zyoUma" & i, sirusi(UnoRank(i)) & UnoRank(i) & "番" & U_name(UnoRank(i)), 1, -1)       '
            strAll = Replace(strAll, "ave" & i, Format(spAve02(UnoRank(i), 0), "##"), 1, -1)       '
        Next i


        If R_zyo = "名古" Then
            strAll = Replace(strAll, "keibazyo", "名古屋競馬場", 1, -1)       'keibazyo
        Else
            strAll = Replace(strAll, "keibazyo", R_zyo & "競馬場", 1, -1)       'keibazyo
        End If

        If R_zyo = "名古" Then
            strAll = Replace(strAll, "hasyuzyo", "名古屋競馬", 1, -1)       'keibazyo
        Else
            strAll = Replace(strAll, "hasyuzyo", R_zyo & "競馬", 1, -1)       'keibazyo
        End If
        strAll = Replace(strAll, "Tardate", Format(R_date, "M月d日"), 1, -1)       'keibazyo
        strAll = Replace(strAll, "Rno", R_no & "R", 1, -1)       'keibazyo
        strAll = Replace(strAll, "raceName", R_name, 1, -1)       'keibazyo
        strAll = Replace(strAll, "Ｊ", "", 1, -1)       'Jyu

        Dim CgiInst As StreamWriter = New StreamWriter(F_kanriDrive() & "\VB\Shop\TwitterZenba\outInstagram.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        CgiInst.WriteLine(strAll)

        CgiInst.WriteLine()
        CgiInst.Close()


    End Sub
#End Region

#Region "twitter用imageの作成1"
    ''' <summary>
    ''' Follows the pattern of modTwitterZenba but for the NewHP\Twitter folder. It refills UnoRank,
    ''' captures graphs only for the ◎, ○ and ▲ horses plus tab 2, and fills JraTwitterMoto.txt and
    ''' JraInstagramMoto.txt into out.txt and outInstagram.txt, with no per-horse lines appended.
    ''' </summary>
    Sub modTwitter()
        '-------------------- twitter，インスタグラムメッセージ-------------
        Dim strFile As String
        Dim FooFileIn As String
        Dim FooFileOut As String
        Dim Foo1 As String
        Dim Foo2 As String
        Dim Foo3 As String

        Dim strAll As String
        Dim tarFile As String
        Dim FooBukidasi As String
        Dim FooJyobaisyu As String
        Dim FooKyori As String
        Dim FooKou As String
        Dim FooShiba As String
        Dim Tenkou As String
        Dim FooMjyo As String
        Dim sw1 As StreamWriter
        Dim sr1 As StreamReader

        Dim sr As StreamReader
        Dim sw As StreamWriter
        Dim ln As String
        Dim tarRow As Integer
        Dim tarColumn As Integer
        Dim sp As Integer '予想指数空欄指定用
        Dim J As Integer
        Dim i As Integer
        Dim K As Integer
        Dim L As Integer
        Dim Flist(5) As String


        FooBukidasi = Format(R_date, "yyMMdd") & R_zyo & Format(R_no, "00")

        ' Only the files are deleted; the folder is not recreated here, so it must already exist
        ' for the image and text writes below.
        DeleteFolder(F_kanriDrive() & "\VB\NewHP\Twitter")

        '----------------------------------------------------------

        '勝ちユニーク予想システムの馬番を返す
        ' Emptied first, so that a mark no runner of this race holds names no horse of an earlier race.
        ReDim UnoRank(5)
        For K = 1 To R_tousuu
            Select Case sirusi(K)
                Case "◎"
                    UnoRank(1) = K
                Case "○"
                    UnoRank(2) = K
                Case "▲"
                    UnoRank(3) = K
                Case "△"
                    UnoRank(4) = K
            End Select
        Next K
        '-------------------------------------------------------------


        frm00Main.tab01.SelectedIndex = 0
        frm00Main.tab01.SelectedIndex = 1

        ' guraph1 to guraph3 show the ◎, ○ and ▲ horses in that order; when one of these marks is
        ' missing, drawGraph receives 0.
        For J = 1 To 3
            drawGraph(UnoRank(J))

            outForm01MainToJpeg(F_kanriDrive() & "\VB\NewHP\Twitter\guraph" & J)
        Next J


        frm00Main.tab01.SelectedIndex = 2
        outForm01MainToJpeg(F_kanriDrive() & "\VB\NewHP\Twitter\sisuu")


        Dim Guma As String
        Dim Ganma() As String
        Dim L1 As Integer
        FooShiba = ""

        ReDim Ganma(5)

        For L1 = 0 To 3
            Ganma(L1) = frm00Main.gridBunseki.Item(1, L1).Value

            FooShiba = FooShiba & " " & sirusi(CInt(Ganma(L1))) & Ganma(L1) & "番" & U_name(CInt(Ganma(L1))) & frm00Main.gridBunseki.Item(8, L1).Value

        Next L1
        '''''''''''''''''''''''''''''

        'kyori
        FooKyori = frm00Main.cmbKyori.Text

        '-------------------------------------------------------

        Using srTW As New StreamReader(F_kanriDrive() & "\VB\NewHP\JraTwitterMoto.txt", System.Text.Encoding.Default)       'ランク馬が読み込む
            Do Until srTW.EndOfStream = True
                FooMjyo = srTW.ReadLine()
                strAll = strAll & vbNewLine & FooMjyo
            Loop
        End Using

        'JraTwitterMoto.txtを丸写しして都][合のいい部分をreplace


        For i = 1 To 4

            ' Here the zyoUma values use the full U_name, not the five-character cut used in
            ' modTwitterZenba.
            strAll = Replace(strAll, "zyoUma" & i, sirusi(UnoRank(i)) & UnoRank(i) & "番" & U_name(UnoRank(i)), 1, -1)       '
            strAll = Replace(strAll, "ave" & i, Format(spAve02(UnoRank(i), 0), "##"), 1, -1)       '
        Next i


        If R_zyo = "名古" Then
            strAll = Replace(strAll, "keibazyo", "名古屋競馬場", 1, -1)       'keibazyo
        Else
            strAll = Replace(strAll, "keibazyo", R_zyo & "競馬場", 1, -1)       'keibazyo
        End If

        If R_zyo = "名古" Then
            strAll = Replace(strAll, "hasyuzyo", "名古屋競馬", 1, -1)       'keibazyo
        Else
            strAll = Replace(strAll, "hasyuzyo", R_zyo & "競馬", 1, -1)       'keibazyo
        End If
        strAll = Replace(strAll, "Tardate", Format(R_date, "M月d日"), 1, -1)       'keibazyo
        strAll = Replace(strAll, "Rno", R_no & "R", 1, -1)       'keibazyo
        strAll = Replace(strAll, "raceName", R_name, 1, -1)       'keibazyo
        strAll = Replace(strAll, "Ｊ", "", 1, -1)       'Jyu

        Dim CgiTwitter As StreamWriter = New StreamWriter(F_kanriDrive() & "\VB\NewHP\Twitter\out.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        CgiTwitter.WriteLine(strAll)

        CgiTwitter.WriteLine()
        CgiTwitter.Close()
        '---------------------------------------------------------------------------------

        strAll = ""
        Using srTW2 As New StreamReader(F_kanriDrive() & "\VB\NewHP\JraInstagramMoto.txt", System.Text.Encoding.Default)       'ランク馬が読み込む
            Do Until srTW2.EndOfStream = True
                FooMjyo = srTW2.ReadLine()
                strAll = strAll & vbNewLine & FooMjyo
            Loop
        End Using

        'JraTwitterMoto.txtを丸写しして都][合のいい部分をreplace


        For i = 1 To 4

            strAll = Replace(strAll, "zyoUma" & i, sirusi(UnoRank(i)) & UnoRank(i) & "番" & U_name(UnoRank(i)), 1, -1)       '
            strAll = Replace(strAll, "ave" & i, Format(spAve02(UnoRank(i), 0), "##"), 1, -1)       '
        Next i


        If R_zyo = "名古" Then
            strAll = Replace(strAll, "keibazyo", "名古屋競馬場", 1, -1)       'keibazyo
        Else
            strAll = Replace(strAll, "keibazyo", R_zyo & "競馬場", 1, -1)       'keibazyo
        End If

        If R_zyo = "名古" Then
            strAll = Replace(strAll, "hasyuzyo", "名古屋競馬", 1, -1)       'keibazyo
        Else
            strAll = Replace(strAll, "hasyuzyo", R_zyo & "競馬", 1, -1)       'keibazyo
        End If
        strAll = Replace(strAll, "Tardate", Format(R_date, "M月d日"), 1, -1)       'keibazyo
        strAll = Replace(strAll, "Rno", R_no & "R", 1, -1)       'keibazyo
        strAll = Replace(strAll, "raceName", R_name, 1, -1)       'keibazyo
        strAll = Replace(strAll, "Ｊ", "", 1, -1)       'Jyu

        Dim CgiInst As StreamWriter = New StreamWriter(F_kanriDrive() & "\VB\NewHP\Twitter\outInstagram.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        CgiInst.WriteLine(strAll)

        CgiInst.WriteLine()
        CgiInst.Close()

    End Sub
#End Region

    ''' <summary>
    ''' Saves a JPEG snapshot of frm00Main at its current outer size to strFileName plus ".jpg".
    ''' Backslashes become forward slashes, which the file APIs accept as separators on Windows and
    ''' on Mono.
    ''' </summary>
    Private Sub outForm01MainToJpeg(ByVal strFileName As String)
        Dim btApp As System.Drawing.Bitmap

        '保存するJpeg画像のサイズでBitmapのインスタンスを生成する
        btApp = New System.Drawing.Bitmap(frm00Main.Width, frm00Main.Height)

        'Form1のDrawToBitmapメソッドを呼び出す
        frm00Main.DrawToBitmap(btApp, New Rectangle(0, 0, frm00Main.Width, frm00Main.Height))
        ' After the form itself is drawn, its child controls are painted over it at their
        ' positions, starting from offset 0,0.
        drawChildrenToBitmap(btApp, frm00Main, 0, 0)

        'Jpegで保存する
        btApp.Save(Replace(strFileName & ".jpg", "\", "/"), System.Drawing.Imaging.ImageFormat.Jpeg)

        'btAppの破棄
        btApp.Dispose()

    End Sub

    ''' <summary>
    ''' Mono の DrawToBitmap はそのコントロールしか描かない（Windows は子コントロールも描く）ので、
    ''' 見えている子コントロールを奥から順に、親の中の位置に重ねて描く。
    ''' </summary>
    Private Sub drawChildrenToBitmap(ByVal bmp As System.Drawing.Bitmap, ByVal parent As Control, ByVal x As Integer, ByVal y As Integer)
        ' In a Controls collection, index 0 is the front of the z-order. Walking from the last
        ' index down to 0 therefore paints back to front, so front controls end up drawn over the
        ' ones behind them.
        For i As Integer = parent.Controls.Count - 1 To 0 Step -1
            Dim c As Control = parent.Controls(i)
            If c.Visible Then
                ' Positions accumulate: a panel at Left 10, Top 20 holding a label at 5, 5 places
                ' the label at 15, 25 in the bitmap. A hidden control is skipped together with all
                ' its descendants.
                c.DrawToBitmap(bmp, New Rectangle(x + c.Left, y + c.Top, c.Width, c.Height))
                drawChildrenToBitmap(bmp, c, x + c.Left, y + c.Top)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes the files directly inside the folder, leaving its subfolders and the folder itself.
    ''' Returns True only when every delete succeeded.
    ''' </summary>
    Function DeleteFolder(ByVal astrDesFolderName As String) As Boolean

        Dim blnSuccess As Boolean

        ' 保存先フォルダの確認
        blnSuccess = False

        Try

            Dim ltblFileSet() As String

            ' Any exception, such as a missing folder or a file in use, stops the deletion at that
            ' point and is swallowed. Files removed before it stay removed, and the result is
            ' False.
            ltblFileSet = Directory.GetFiles(astrDesFolderName)    'ファイル名を配列ltblFileSetに取得
            ' 確認フォルダ内にある指定拡張子フォルダ数の分、削除
            For Each strDeleteFile As String In ltblFileSet
                File.Delete(strDeleteFile)
            Next
            blnSuccess = True

        Catch ex As System.Exception
        End Try
        Return blnSuccess
    End Function
End Module
