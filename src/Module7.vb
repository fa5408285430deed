''' <summary>
''' Loads one race's entry table into shared module-level state and refreshes the main form from it.
''' funRaceRead is the entry point. It hides the form's panels and calls funSyutuRead, which uses
''' funTarUrl to build the race page address from the T_kaisai table and Jra.ini, fetches that page
''' with ReadWebBrowser, and has convertSyutuba parse grid text from strMotoTxt into the R_ race
''' fields and the U_ per-horse arrays. readWebUma, the calculation routines and the drawing
''' routines then run in a fixed order before the panels are shown again. convertSyutubaNew parses
''' raw HTML in strHtml into the same fields, and F_kyakusitu labels a horse's running style from
''' the corner positions stored in U_tuka.
''' </summary>
Module Module7
    Function funRaceRead(ByVal tarZyo As String, ByVal tarDate As Date, ByVal tarRace As Integer) As Boolean

        Dim INTSA As Integer
        ' Number of days from datVersion to the target date, positive when tarDate is later.
        INTSA = DateDiff(DateInterval.Day, datVersion, tarDate)

        ' When booKigen is False, only race 1 can be read; any other race number shows the update
        ' message and returns with the default result False.
        If booKigen = False And tarRace <> 1 Then
            MessageBox.Show("Gold情報ファイルを更新してください。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End If

        ' The panels stay hidden while data is reloaded and are shown again only at the end of the
        ' success path, so every early exit below leaves them hidden.
        frm00Main.gridPrintBacyu.Visible = False
        frm00Main.Picture1.Visible = False
        frm00Main.Picture2.Visible = False
        frm00Main.DataGridView1.Visible = False

        frm00Main.Label1.Text = Format(tarDate, "yyyy/MM/dd") & " " & tarZyo & " " & tarRace & "Rの読込中・・・"
        frm00Main.gridBunseki.Visible = False

        ' A failed entry-table read returns False, and the dialog is suppressed when booZyunkai is
        ' True, so the caller then sees only the False result.
        If funSyutuRead(tarZyo, tarDate, tarRace) = False Then
            If booZyunkai = False Then
                MessageBox.Show("出馬表を読込めません。対象レースが存在しないか、ネットに未接続です。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            funRaceRead = False
            Exit Function
        End If

        ' readWebUma runs only after funSyutuRead has filled the per-horse fields; the trailing
        ' "02" in the message tells this failure apart from the one above.
        If readWebUma() = False Then
            If booZyunkai = False Then
                MessageBox.Show("出馬表を読込めません。対象レースが存在しないか、ネットに未接続です。02", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            funRaceRead = False
            Exit Function
        End If

        Call funCalSpSisuu()
        Call drawPrintBacyu()

        frm00Main.gridPrintBacyu.Visible = True
        ' R_info was filled by the converter with the date, venue, race title and conditions, and
        ' it replaces the loading message in the label.
        frm00Main.Label1.Text = R_info

        Call writeGraphGrid()

        ' The scrollbar and GraphShift are reset before drawGraph(1), so every newly loaded race
        ' starts the graph from the same position.
        frm00Main.HScrollBar1.Value = -9
        GraphShift = 0
        Call drawGraph(1)

        frm00Main.ToolStripButton4.Enabled = True
        frm00Main.ToolStripButton5.Enabled = True

        frm00Main.StatusLabel1.Text = "指数書込み中・・・"
        frm00Main.Refresh()
        Call iniBunseki()

        ' drawTaisen and the completion status run unless booKanri and booZyunkai are both True.
        If booKanri = True And booZyunkai = True Then
        Else
            Call drawTaisen()        '相性表
            frm00Main.StatusLabel1.Text = "読込完了！"
            frm00Main.Refresh()
        End If

        frm00Main.gridPrintBacyu.Visible = True
        frm00Main.Picture1.Visible = True
        frm00Main.Picture2.Visible = True
        frm00Main.DataGridView1.Visible = True
        frm00Main.gridBunseki.Visible = True

        funRaceRead = True

    End Function

    ''' <summary>
    ''' Returns False when no URL can be built or the conversion fails, and True otherwise. It sets
    ''' R_zyo, R_no and R_code before fetching.
    ''' </summary>
    Private Function funSyutuRead(ByVal tarZyo As String, ByVal tarDate As Date, ByVal tarRace As Integer) As Boolean
        Dim strTarUrl As String
        Dim strRaceCode As String
        Dim intN As Integer
        Dim strC As String

        ' Resets the per-horse arrays before a new race is read; convertSyutuba calls setRedim
        ' again with the same arguments after its own checks.
        Call setRedim(18, lngMaxRireki)

        strTarUrl = funTarUrl(tarZyo, tarDate, tarRace)

        If strTarUrl = "" Then
            funSyutuRead = False
            Exit Function
        End If

        R_zyo = "Ｊ" & tarZyo
        R_no = tarRace
        ' R_code is the prefixed venue, the date as yyyyMMdd and the unpadded race number. For
        ' example, venue "X", 2021/05/02 and race 11 give "ＪX2021050211", while race 1 gives
        ' "ＪX202105021".
        R_code = R_zyo & Format(tarDate, "yyyyMMdd") & tarRace

        frm00Main.StatusLabel1.Text = "出走表読込中・・・"

        Call ReadWebBrowser(strTarUrl)

        If convertSyutuba() = False Then
            funSyutuRead = False
            Exit Function
        End If

        frm00Main.StatusLabel1.Text = "出走表読込完了"


        funSyutuRead = True


    End Function

    ''' <summary>
    ''' Resolves the page address from the round and day held in T_kaisai for the given year,
    ''' month-day and venue, and returns "" when no row matches.
    ''' </summary>
    Private Function funTarUrl(ByVal tarZyo As String, ByVal tarDate As Date, ByVal tarRace As Integer) As String
        Dim cnn As OleDb.OleDbConnection '接続のためのオブジェクト
        Dim sql As String                '選択クエリのSQL文
        Dim dad As OleDb.OleDbDataAdapter '抽出結果を収納するデータアダプタ
        Dim ds As DataSet                'データセット
        Dim dvBaba As DataView           '抽出後のデータビュー
        Dim tar As String


        Dim strZyoCode As String

        Dim strHa1 As String
        Dim strHa2 As String


        Dim strCode As String

        Dim strCourceUrl As String

        strZyoCode = F_convertZyoJRA("Ｊ" & tarZyo)

        '//------- T_kaisaiテーブルから開催回数を取得してコースURLを組み立て（２０２０前期から）
        cnn = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & F_appPath() & "\narbase.dat;Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
        ' The whole table is loaded and then filtered in memory with a DataView row filter. The
        ' values are compared as text, so Year must match a four-digit year and MonthDay a
        ' four-digit string such as "0502".
        sql = "SELECT * FROM T_kaisai"
        dad = New OleDb.OleDbDataAdapter(sql, cnn)
        ds = New DataSet("dsBaba")
        dad.Fill(ds, "dsBaba")
        sql = "Year = '" & Format(tarDate, "yyyy") & "' AND MonthDay = '" & Format(tarDate, "MMdd") & "' AND JyoCD = '" & strZyoCode & "'"

        dvBaba = New DataView(ds.Tables("dsBaba"), sql, "", DataViewRowState.CurrentRows)
        ' Only the first matching row is used, and the two values are read by column position, so
        ' the table's column order must not change.
        If dvBaba.Count > 0 Then
            strHa1 = dvBaba.Item(0).Item(6)  '開催回数
            strHa2 = dvBaba.Item(0).Item(7)  '開催日数
        Else
            ' The empty string is the failure signal that funSyutuRead checks.
            funTarUrl = ""
            Exit Function
        End If

        ' The result is the SyutubaUrl value from the SpAnalyzer section of Jra.ini (or the
        ' built-in default), followed by the two-digit year, the venue code, strHa1, strHa2, the
        ' two-digit race number and "/". For example, 2021 race 3 at code "05" with stored values
        ' "02" and "04" appends "2105020403/".
        cnn.Close()
        '//-------

        funTarUrl = New cIni(F_appPath() & "\Jra.ini").GetIniString("SpAnalyzer", "SyutubaUrl", "https://keiba.yahoo.co.jp/race/denma/") _
            & Format(tarDate, "yy") & strZyoCode & strHa1 & strHa2 & Format(tarRace, "00") & "/"


    End Function

    ''' <summary>
    ''' Walks strHtml with successive InStr searches, each starting from the previous hit, so the
    ''' page sections must appear in the order searched here.
    ''' </summary>
    Private Function convertSyutubaNew() As Boolean

        Dim intN As Integer
        Dim intS As Integer
        Dim intT As Integer
        Dim intH As Integer
        Dim intP As Integer
        Dim intQ As Integer
        Dim intRM As Integer
        Dim i As Integer
        Dim j As Integer
        Dim HukuZyo As Integer

        Dim strTemp As String
        Dim strC As String
        Dim strT As String

        Dim strDate As String
        Dim strCourceType As String

        Dim strTare As String
        Dim strBaba As String
        Dim strMae As String
        Dim strUsiro As String

        Dim strGue1 As String
        Dim strGue2 As String
        Dim strPoint As String

        Dim intTemp As Integer

        Dim c1 As Single
        Dim c2 As Single
        Dim cc As Single

        Dim ppp As String
        Dim intGazou As Integer

        Dim nnn As Integer

        ' Runtime errors are trapped only when booKanri is False; the handler shows a message and
        ' the function returns False.
        If booKanri = False Then
            On Error GoTo Err_AA04
        End If

        intS = 1

        strTemp = strHtml

        intT = InStr(intS, strHtml, "raceTitDay")
        If intT = 0 Then
            convertSyutubaNew = False
            Exit Function
        End If

        intS = intT
        ' The heading is taken from four characters before "年" (the four-digit year) up to the
        ' next "</h".
        intT = InStr(intS, strHtml, "年")
        intT = intT - 4
        intP = InStr(intT, strHtml, "</h")

        strTemp = Mid(strHtml, intT, intP - intT)

        intS = intP

        ' The venue is the text between "）" and "第" with blanks removed, cut to two characters,
        ' and it also starts R_code.
        intT = InStr(1, strTemp, "）")
        intP = InStr(1, strTemp, "第")
        R_zyo = Mid(strTemp, intT + 1, intP - intT - 1)
        R_zyo = F_KillBlank(R_zyo)
        R_zyo = Left(R_zyo, 2)
        R_zyo02 = F_Convert_chiiki(R_zyo)
        R_code = R_zyo

        R_info = strTemp

        ' The date is rebuilt as year/month/day, so "2021年5月2日" becomes "2021/5/2", and R_code
        ' then gains "210502".
        intP = InStr(1, strTemp, "年")
        strDate = Mid(strTemp, 1, intP - 1) & "/"
        intT = intP + 1

        intP = InStr(1, strTemp, "月")
        strDate = strDate & Mid(strTemp, intT, intP - intT) & "/"
        intT = intP + 1

        intP = InStr(1, strTemp, "日")
        strDate = strDate & Mid(strTemp, intT, intP - intT)

        R_date = DateValue(strDate)
        R_code = R_code & Format(R_date, "yyMMdd")


        ' The race number is the text between "第" and "競", so "第11競走" gives 11 and appends "11" to
        ' R_code.
        intT = InStr(1, strTemp, "第")
        intP = InStr(1, strTemp, "競")
        strDate = Mid(strTemp, intT + 1, intP - intT - 1)
        R_no = CInt(strDate)
        R_code = R_code & Format(R_no, "00")

        intT = InStr(intS, strHtml, "subTitle")
        intS = intT

        intT = InStr(intS, strHtml, "<h3>")
        intT = intT + 4
        intP = InStr(intT, strHtml, "</h3>")

        strTemp = Mid(strHtml, intT, intP - intT)
        intS = intP

        R_name = strTemp

        ' R_class is the first full-width letter from Ａ to Ｆ found in the race name, plus the
        ' character after it; if none is found, R_class keeps its previous value.
        For j = 0 To 5
            Select Case j
                Case 0 : strC = "Ａ"
                Case 1 : strC = "Ｂ"
                Case 2 : strC = "Ｃ"
                Case 3 : strC = "Ｄ"
                Case 4 : strC = "Ｅ"
                Case 5 : strC = "Ｆ"
            End Select
            intT = InStr(1, R_name, strC)
            If intT > 0 Then
                R_class = Mid(R_name, intT, 2)
                Exit For
            End If
        Next
        R_info = R_info & " " & R_name

        intT = InStr(intS, strHtml, "dataArea")
        intS = intT
        intT = InStr(intS, strHtml, "<li>")
        intT = intT + 4
        intP = InStr(intT, strHtml, "</li>")

        strTemp = Mid(strHtml, intT, intP - intT)
        intS = intP

        strDate = Mid(strTemp, 1, 1)

        ' Turf is detected only from the first character of the conditions text; anything else
        ' counts as 0.
        If strDate = "芝" Then
            R_siba = 1
        Else
            R_siba = 0
        End If

        ' The distance is the four characters before the full-width "ｍ", e.g. "1600ｍ" gives 1600.
        intP = InStr(1, strTemp, "ｍ")
        strDate = Mid(strTemp, intP - 4, 4)
        R_kyori = CInt(strDate)

        ' The track condition is the single character right after "馬場：", converted by
        ' F_Convert_baba.
        intT = InStr(1, strTemp, "馬場：")
        strDate = Mid(strTemp, intT + 3, 1)
        strDate = F_KillBlank(strDate)
        R_baba = F_Convert_baba(strDate)

        intT = InStr(1, strTemp, "サラ")
        ' The conditions text up to two characters before "サラ" is appended to R_info.
        R_info = R_info & " " & Mid(strTemp, 1, intT - 3)

        ' Each pass finds the next "horseNum" and jumps 100 characters past it. When no more are
        ' found, InStr returns 0, so intT is 100 and R_tousuu becomes i - 2; for example, nine
        ' hits followed by a miss at i = 10 give 8. If all 18 passes find a marker, R_tousuu is
        ' left unchanged.
        For i = 1 To 18
            intT = InStr(intT, strHtml, "horseNum") + 100
            If intT < 101 Then
                R_tousuu = i - 2
                Exit For
            End If
        Next

        intT = intS

        '馬名、騎手名、牡牝、斤量、馬体重の取得
        For i = 1 To R_tousuu
            intT = InStr(intT, strHtml, "horseNum")

            intT = InStr(intT + 8, strHtml, i & "")

            ' Fields are parsed only when the horse number was found past position 100, so a
            ' missing number leaves that horse's entries untouched.
            If intT > 100 Then
                intT = InStr(intT + 8, strHtml, "LoginCode")
                intT = InStr(intT + 1, strHtml, "=")
                intP = InStr(intT + 1, strHtml, ">")
                ' The URL runs from after "=" to one character before ">", which drops the closing
                ' quote.
                strTemp = Mid(strHtml, intT + 1, intP - intT - 2)
                U_url(i) = strTemp


                intT = InStr(intT + 1, strHtml, ">")
                intP = InStr(intT + 1, strHtml, "<")
                strTemp = Mid(strHtml, intT + 1, intP - intT - 1)
                U_name(i) = strTemp

                intT = InStr(intT + 1, strHtml, "riderLicenseNo")
                intT = InStr(intT + 1, strHtml, ">")
                intP = InStr(intT + 1, strHtml, "<")
                strTemp = Mid(strHtml, intT + 1, intP - intT - 1)
                U_kisyu(i, 0) = strTemp
                U_kisyu(i, 0) = F_KillBlank(U_kisyu(i, 0))

                '//牝馬マーク（Ｍ）の消去
                intT = InStr(intT + 1, strHtml, "noBorder")
                ' If "male" is absent or more than 100 characters past "noBorder", the sex/age
                ' text is the next tag content; otherwise it is read after the tag that follows
                ' the mark.
                intP = InStr(intT + 1, strHtml, "male")
                If intP > intT + 100 Or intP = 0 Then
                    intT = InStr(intT + 1, strHtml, ">")
                    intP = InStr(intT + 1, strHtml, "<")
                    strTemp = Mid(strHtml, intT + 1, intP - intT - 1)
                Else
                    intT = InStr(intP + 1, strHtml, ">")
                    intP = InStr(intT + 1, strHtml, "<")
                    strTemp = Mid(strHtml, intT + 1, intP - intT - 1)
                End If
                U_seirei(i) = strTemp


                U_seirei(i) = F_KillBlank(U_seirei(i))

                intT = InStr(intT + 1, strHtml, "<td>")
                intP = InStr(intT + 1, strHtml, "</td>")
                ' The next cell's content, skipping the four-character "<td>" tag, is stored in
                ' U_hada.
                strTemp = Mid(strHtml, intT + 4, intP - intT - 4)
                strTemp = F_KillBlank(strTemp)
                U_hada(i) = strTemp

                '斤量の取得
                intT = InStr(intT + 1, strHtml, "<td>")
                ' The weight carried is the integer part up to "." plus one decimal digit. If that
                ' part is not numeric, its first character is dropped and three characters are
                ' kept, so "x54" becomes "54" and the result is 54.0.
                intP = InStr(intT + 1, strHtml, ".")
                strTemp = Mid(strHtml, intT + 4, intP - intT - 4)
                If IsNumeric(strTemp) Then
                Else
                    strTemp = Mid(strTemp, 2, 3)
                End If
                strTemp = strTemp & "." & Mid(strHtml, intP + 1, 1)
                strTemp = F_KillBlank(strTemp)
                U_hutan(i, 0) = CSng(strTemp)

                '馬体重の取得
                intT = InStr(intT + 1, strHtml, "odds_weight")
                intP = InStr(intT + 1, strHtml, "<")
                ' The body weight starts 13 characters after the start of "odds_weight" and is
                ' stored only when it is numeric.
                strTemp = Mid(strHtml, intT + 13, intP - intT - 13)
                strTemp = F_KillBlank(strTemp)
                If IsNumeric(strTemp) Then
                    U_taizyu(i, 0) = CInt(strTemp)
                End If

                ' Index 0 of each history array holds the race being loaded.
                U_date(i, 0) = R_date
                U_kyori(i, 0) = R_kyori
                U_zyo(i, 0) = R_zyo
                U_rno(i, 0) = R_no

            End If
        Next

        intT = intS

        '枠番の取得
        For i = 1 To R_tousuu
            intT = InStr(intT, strHtml, "horseNum")
            intT = InStr(intT + 8, strHtml, i & "")
            intQ = intT
            If intT > 100 Then
                ' The frame is searched from 200 characters before the horse number. If the frame
                ' value ends before that number it is parsed; otherwise the previous horse's frame
                ' is copied, as for horses that share a frame cell.
                intT = InStr(intT - 200, strHtml, "courseNum")
                intT = InStr(intT + 1, strHtml, ">")
                intP = InStr(intT + 1, strHtml, "<")
                If intP < intQ Then
                    strTemp = Mid(strHtml, intT + 1, intP - intT - 1)
                    U_waku(i, 0) = CInt(Mid(strHtml, intT + 1, intP - intT - 1))
                Else
                    U_waku(i, 0) = U_waku(i - 1, 0)
                End If
            End If

            ' Restores the search start to this horse's number, so the next pass begins after it.
            intT = intQ

        Next


        convertSyutubaNew = True

        On Error GoTo 0

        Exit Function

' No value is assigned on this path, so the function returns False after the message.
Err_AA04:
        On Error GoTo 0
        MsgBox("Rdata読込みエラー(err-AA04)")

    End Function


    '出馬表の変換
    Private Function convertSyutuba() As Boolean
        ' Reads the entry table from the strMotoTxt text grid, where the first index moves one
        ' step per horse row.
        Dim moji_ck As Integer
        Dim gyou As Integer
        Dim retu As Integer
        Dim cnt As Integer
        Dim moji_tmp As String
        Dim num_tmp As Integer
        Dim txt_tmp(20) As String
        Dim timeStart As Long
        Dim timeNow As Long
        Dim waku_tmp As Integer
        Dim retu_tmp As Integer
        Dim cnt02 As Integer
        Dim moji1 As String
        Dim moji2 As String
        Dim moji1_2 As String

        Dim strA As String
        Dim strB As String


        moji_ck = 1

        ' The scan stops on the pass after a cell starting with "20" (a year) is found, which
        ' leaves moji_ck one past that index. A hit at index 19, or no hit at all (21), reaches
        ' the check below and is reported as an unconfirmed table.
        Do
            If moji1 = "" Then
            Else
                Exit Do
            End If
            For gyou = 0 To 20
                If Mid(strMotoTxt(moji_ck, gyou), 1, 2) = "20" Then
                    moji1 = strMotoTxt(moji_ck, gyou)
                    Exit For
                End If
            Next
            moji_ck = moji_ck + 1
        Loop Until moji_ck >= 21

        If moji_ck >= 20 Then
            Call MsgBox("出走表が未確定です。枠順確定までお待ちください")
            convertSyutuba = False
            Exit Function
        End If

        '-----------------
        Call setRedim(18, lngMaxRireki)
        '-----------------

        cnt = 1
        num_tmp = 0

        Dim txtS(20) As String
        Dim mN As Integer

        For mN = 0 To 10
            ' Splits the header line on "|" into at most eleven pieces; any text after the last
            ' "|" is dropped. Piece 0 holds the date and piece 2 the course text.
            num_tmp = InStr(cnt, moji1, "|")
            If num_tmp <= 0 Then
                Exit For
            Else
                txtS(mN) = Mid(moji1, cnt, num_tmp - cnt)
                cnt = num_tmp + 1
            End If
        Next

        ' R_info gets pieces 0 to 2, with the course-guide label removed, then a line break and
        ' pieces 5 and 6.
        moji2 = Replace(txtS(2), "[コースガイド]", "", 1, , CompareMethod.Binary)

        moji1_2 = txtS(0) & txtS(1) & moji2 & vbCrLf & txtS(5) & txtS(6)
        R_info = moji1_2

        '//-------- 日付の計算
        num_tmp = InStr(1, txtS(0), "（")
        ' The date is the text before "（" and is converted to a Date on assignment.
        moji_tmp = Mid(txtS(0), 1, num_tmp - 1)
        R_date = moji_tmp

        '//-------- コース種類の判定
        If InStr(1, txtS(2), "芝") > 0 Then
            R_siba = 1
        ElseIf InStr(1, txtS(2), "ダート") > 0 Then
            R_siba = 0
        Else
        End If


        '//-------- コースの距離の取得
        num_tmp = InStr(1, txtS(2), "m")

        ' The distance is the four characters before the first half-width "m".
        moji_tmp = Mid(txtS(2), num_tmp - 4, 4)
        R_kyori = CInt(moji_tmp)

        '//-------
        For gyou = 0 To 20
            For retu = 0 To 20
                If waku_tmp <> 0 Then Exit For
                If strMotoTxt(gyou, retu) = "1" Then
                    waku_tmp = gyou
                    retu_tmp = retu
                    Exit For
                End If
            Next
        Next

        ' One horse per row down from the anchor, counted until an empty cell. For example, 12
        ' filled rows make cnt 13 hit the empty cell, so R_tousuu is 12. If all 19 rows are
        ' filled, R_tousuu is unchanged.
        For cnt = 1 To 19
            If strMotoTxt(waku_tmp + cnt - 1, retu_tmp) = "" Then
                R_tousuu = cnt - 1
                Exit For
            Else
                U_waku(cnt, 0) = CInt(strMotoTxt(waku_tmp + cnt - 1, retu_tmp))
            End If
        Next
        If R_tousuu = 0 Then
            Call MsgBox("出走表が未確定です。枠順確定までお待ちください")
            convertSyutuba = False
            Exit Function

        End If



        '//--------- 馬名、牡牝、生年月日
        For cnt = 1 To R_tousuu
            ' The name is the text before the first 牡, 牝 or せん (checked in that order), and
            ' U_seirei runs from that mark up to "/". For example, "ABC牡3/…" gives "ABC" and "牡3";
            ' with no mark, both are left empty.
            num_tmp = InStr(1, strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 2), "牡")
            If num_tmp = 0 Then
                num_tmp = InStr(1, strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 2), "牝")
                If num_tmp = 0 Then
                    num_tmp = InStr(1, strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 2), "せん")
                End If
            End If
            If num_tmp = 0 Then
                U_name(cnt) = ""
                U_seirei(cnt) = ""
            Else
                U_name(cnt) = Mid(strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 2), 1, num_tmp - 1)
                cnt02 = num_tmp
                num_tmp = InStr(1, strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 2), "/")
                U_seirei(cnt) = Mid(strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 2), cnt02, num_tmp - cnt02)
            End If
        Next

        '//-------- 騎手名の取得
        For cnt = 1 To R_tousuu

            ' The jockey is the first four characters of the column two to the right of the name
            ' column.
            U_kisyu(cnt, 0) = Mid(strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 4), 1, 4)
        Next

        '//--------- 斤量の取得
        For cnt = 1 To R_tousuu
            ' The weight carried is four characters starting at the first "5" in that column, or
            ' else "6", or else "4", e.g. "55.0"; with none found, U_hutan keeps its previous
            ' value.
            num_tmp = InStr(1, strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 4), "5")
            If num_tmp = 0 Then
                num_tmp = InStr(1, strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 4), "6")
                If num_tmp = 0 Then
                    num_tmp = InStr(1, strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 4), "4")
                End If
            End If
            If num_tmp > 0 Then
                U_hutan(cnt, 0) = Mid(strMotoTxt(waku_tmp + cnt - 1, retu_tmp + 4), num_tmp, 4)
            End If

        Next

        '//--------JRA_URLの取得
        For cnt = 1 To R_tousuu
            moji1 = "/directory/horse/"
            ' The ten characters after "/directory/horse/" in the column left of the frame are
            ' appended to the UmaUrl base from Jra.ini, followed by "/".
            num_tmp = InStr(1, strMotoTxt(waku_tmp + cnt - 1, retu_tmp - 1), moji1)
            moji_tmp = Mid(strMotoTxt(waku_tmp + cnt - 1, retu_tmp - 1), num_tmp + Len(moji1), 10)
            U_url(cnt) = New cIni(F_appPath() & "\Jra.ini").GetIniString("SpAnalyzer", "UmaUrl", "http://db.netkeiba.com/horse/") & moji_tmp & "/"

        Next

        convertSyutuba = True
    End Function

    ''' <summary>
    ''' Labels the running style of one horse's run at index tarCount from up to four corner
    ''' positions in U_tuka.
    ''' </summary>
    Private Sub F_kyakusitu(ByVal tarNo As Integer, ByVal tarCount As Integer)
        Dim i As Integer
        Dim intD As Integer
        Dim intR As Integer

        If booKanri = False Then
            On Error GoTo Err_KS_1
        End If

        ' intD is the number of leading non-zero corners, so positions 3, 2, 0 give 2, and four
        ' non-zero positions give 4.
        For i = 1 To 4
            If U_tuka(tarNo, i, tarCount) = 0 Then
                intD = i - 1
                Exit For
            ElseIf i = 4 Then
                intD = 4
            End If
        Next

        ' A 1 at any corner before the last recorded one gives 逃. Otherwise the last corner
        ' decides: 4 or better is 先, within two thirds of the field is 差, and anything else is 追
        ' when there are at least 6 runners. For example, with 12 runners and a last corner of 9
        ' (more than 8), the result is 追. The checks require an empty entry, so an already filled
        ' entry falls through to 差.
        If intD > 1 Then    '//１走前との比較
            For i = 1 To intD - 1
                If U_tuka(tarNo, i, tarCount) = 1 Then
                    U_kyakusitu(tarNo, tarCount) = "逃"
                    Exit Sub
                End If
            Next

            If U_kyakusitu(tarNo, tarCount) = "" And U_tuka(tarNo, intD, tarCount) <= 4 Then
                U_kyakusitu(tarNo, tarCount) = "先"
            ElseIf U_kyakusitu(tarNo, tarCount) = "" And U_tuka(tarNo, intD, tarCount) <= R_tousuu * 2 / 3 Then
                U_kyakusitu(tarNo, tarCount) = "差"
            ElseIf U_kyakusitu(tarNo, tarCount) = "" And R_tousuu >= 6 Then
                U_kyakusitu(tarNo, tarCount) = "追"
            Else
                U_kyakusitu(tarNo, tarCount) = "差"
            End If
        Else
            ' Fewer than two recorded corners leave the label empty.
            U_kyakusitu(tarNo, tarCount) = ""
        End If

        On Error GoTo 0

        Exit Sub

' On error, only the message is shown and the label is not changed.
Err_KS_1:
        On Error GoTo 0
        MsgBox("Error-ReadWeb-7")

    End Sub

End Module
