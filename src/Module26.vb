''' <summary>
''' Loads one race's entry list and each entrant's past runs from a local Access database into
''' shared R_ and U_ variables, then has the main form draw its tables and graphs from them.
''' funRaceReadJRA is the entry point: it hides the form's grids, calls funSyutuRead, and only when
''' that returns True runs the index calculation and drawing routines in a fixed order before
''' showing the controls again. funSyutuRead reads in three stages: the race row, then the horse
''' rows, then each horse's history. Its second history pass builds its queries from U_zyoCode,
''' U_date and U_rno, which the first pass fills. funSyutuRead_bak fills the same globals through
''' OleDb DataSets filtered by DataViews instead of ADO recordsets.
''' </summary>
Module Module26

    ''' <summary>
    ''' Returns True only after the whole load and redraw finish. Every early Exit Function leaves
    ''' the result at its default, False, and returns before the controls hidden below are shown
    ''' again.
    ''' </summary>
    Public Function funRaceReadJRA(ByVal tarZyo As String, ByVal tarDate As Date, ByVal tarRace As Integer) As Boolean

        Dim datesa As Integer '述べ日

        datesa = DateDiff(DateInterval.Day, datVersion, tarDate)

        ' Without booKigen, race number 1 is the only race that may be loaded; any other number
        ' shows the error and returns False.
        If booKigen = False And tarRace <> 1 Then
            MessageBox.Show("Gold情報ファイルを更新してください。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End If

        ' The grids and pictures stay hidden while the shared arrays are rebuilt, and are shown
        ' again only on the success path at the end.
        frm00Main.gridPrintBacyu.Visible = False
        frm00Main.Picture1.Visible = False
        frm00Main.Picture2.Visible = False
        frm00Main.DataGridView1.Visible = False

        frm00Main.Label1.Text = Format(tarDate, "yyyy/MM/dd") & " " & tarZyo & " " & tarRace & "Rの読込中・・・"

        frm00Main.gridBunseki.Visible = False

        ' When booZyunkai is set, a failed read exits silently with no message box. Otherwise
        ' booJraVan picks which of the two messages is shown.
        If funSyutuRead(tarZyo, tarDate, tarRace) = False Then
            If booZyunkai = False Then

                Select Case booJraVan
                    Case True
                        MessageBox.Show("出馬表確定までお待ちください。DataLab.を更新してください。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Function
                    Case False

                End Select

                MessageBox.Show("出馬表を読込めません。対象レースが存在しないか、ネットに未接続です。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Exit Function
        End If

        ' This runs only after funSyutuRead has filled the R_ and U_ data. The drawing calls below
        ' read that data, so this order must be kept.
        funCalSpSisuu()

        drawPrintBacyu()
        frm00Main.gridPrintBacyu.Visible = True
        ' R_info is the two-line title built inside funSyutuRead, and it replaces the "loading"
        ' text set above.
        frm00Main.Label1.Text = R_info
        writeGraphGrid()

        ' The scrollbar and GraphShift are both reset before drawGraph(1), so each newly loaded
        ' race starts at the same graph position.
        frm00Main.HScrollBar1.Value = -9
        GraphShift = 0
        drawGraph(1)

        frm00Main.ToolStripButton4.Enabled = True
        frm00Main.ToolStripButton5.Enabled = True


        frm00Main.StatusLabel1.Text = "指数書込み中・・・"
        frm00Main.Refresh()

        iniBunseki()

        ' When booKanri and booZyunkai are both True, drawTaisen and the "done" status are
        ' skipped. The controls are still shown again below.
        If booKanri = True And booZyunkai = True Then
        Else
            drawTaisen()
            frm00Main.StatusLabel1.Text = "読込完了！"
            frm00Main.Refresh()
        End If

        frm00Main.gridPrintBacyu.Visible = True
        frm00Main.Picture1.Visible = True
        frm00Main.Picture2.Visible = True
        frm00Main.DataGridView1.Visible = True
        frm00Main.gridBunseki.Visible = True

        funRaceReadJRA = True

    End Function

    ''' <summary>
    ''' Returns False when the race row is missing, when it is rejected by its DataKubun, or when
    ''' the horse count does not match. Each of those exits closes dbCon01, as does the success path
    ''' at the end.
    ''' </summary>
    Private Function funSyutuRead(ByVal tarZyo As String, ByVal tarDate As Date, ByVal tarRace As Integer) As Boolean

        Dim strAnswer As String
        Dim strSex As String
        Dim strJyouken As String
        Dim strGrade As String
        Dim strShubetu As String
        Dim strKigou As String
        Dim strWork As String
        Dim strNameRy As String
        Dim datWork As Date
        Dim RirekiNo As Integer
        Dim tukaNo As Integer

        Dim adoD As New ADODB.Recordset
        Dim adoU As New ADODB.Recordset

        ' All queries in this function run on dbCon01, opened against JraVanDB.mdb in the
        ' application folder.
        Call ADO_dbOpen(1, F_appPath() & "\JraVanDB.mdb", "")

        ' Called before any R_ or U_ value is written. Slot 0 of each two-dimensional U_ array
        ' holds this race, and slots 1 to lngMaxRireki hold past runs.
        Call setRedim(18, lngMaxRireki)

        '-----------------------レース情報読込み-----------------------
        R_zyoCode = F_convertZyoJRA("Ｊ" & tarZyo)
        R_zyo = "Ｊ" & tarZyo

        ' Unlike the SQL below, the race number here is not zero-padded. Race 5 adds "5" to R_code
        ' but matches RaceNum '05' in the queries.
        R_code = R_zyo & Format(tarDate, "yyyyMMdd") & tarRace
        R_date = tarDate
        R_no = tarRace

        frm00Main.StatusLabel1.Text = "出走表読込中・・・"
        frm00Main.Refresh()


        ' Year and MonthDay are compared as text, so R_date is split into "yyyy" and "MMdd". Only
        ' JyoCD has its single quotes doubled.
        strAnswer = "SELECT * FROM RACE"
        strAnswer = strAnswer & " WHERE Year = '" & Format(R_date, "yyyy") & "' AND "
        strAnswer = strAnswer & "MonthDay = '" & Format(R_date, "MMdd") & "' AND "
        strAnswer = strAnswer & "JyoCD = '" & Replace(R_zyoCode, "'", "''") & "' AND "
        strAnswer = strAnswer & "RaceNum = '" & Format(tarRace, "00") & "'"

        ' Every query here opens with cursor type 1 (keyset) and lock type 3 (optimistic). A
        ' keyset cursor reports a real RecordCount, which the checks and the loop bound below
        ' depend on.
        adoD.Open(strAnswer, dbCon01, 1, 3)
        If adoD.RecordCount > 0 Then

            ' A race row whose DataKubun is 1 is rejected unless booKanri is set. The caller
            ' reports that case with its "wait for the entry list to be confirmed" message when
            ' booJraVan is True.
            If adoD.Fields("DataKubun").Value = 1 And booKanri = False Then
                funSyutuRead = False
                adoD.Close()
                dbCon01.Close()
                Exit Function
            End If

            R_tousuu = adoD.Fields("TorokuTosu").Value
            R_kyori = adoD.Fields("Kyori").Value


            ' TrackCD 22 or lower counts as turf (R_siba = 1) and anything higher as dirt. TrackCD
            ' 53, for example, gives R_siba 0 here and also sets R_syougai further down.
            Select Case CInt(adoD.Fields("TrackCD").Value)
                Case Is <= 22 '芝コース
                    R_siba = 1
                Case Else 'ダートコース
                    R_siba = 0
            End Select

            strNameRy = Trim(adoD.Fields("Ryakusyo6").Value)

            ' Takes the condition name from the first of JyokenCD1 to JyokenCD5 that is nonzero.
            ' If all five are 0, strJyouken stays Nothing and adds nothing when concatenated.
            For ii = 1 To 5
                If adoD.Fields("JyokenCD" & ii).Value <> 0 Then
                    strJyouken = objCodeConv.GetCodeName("2007", adoD.Fields("JyokenCD" & ii).Value, "1")
                    Exit For
                End If
            Next

            strSex = objCodeConv.GetCodeName("2008", adoD.Fields("JyuryoCD").Value, "1")

            ' Only grade codes A to D produce a grade label, cut to its first two characters. Any
            ' other code leaves strGrade empty, so the race name falls back to the condition text.
            Select Case adoD.Fields("GradeCD").Value
                Case "A", "B", "C", "D"
                    strGrade = Mid(objCodeConv.GetCodeName("2003", adoD.Fields("GradeCD").Value, "1"), 1, 2)
                Case Else
                    strGrade = ""

            End Select

            strShubetu = objCodeConv.GetCodeName("2005", adoD.Fields("SyubetuCD").Value, "3")
            strKigou = objCodeConv.GetCodeName("2006", adoD.Fields("KigoCD").Value, "1")

            ' The name is the short name plus the grade, or the short name plus the condition when
            ' there is no grade. With no short name it is the race type plus the condition. Either
            ' way it is cut to 10 characters below.
            If strNameRy <> "" Then

                R_name = strNameRy

                Select Case strGrade
                    Case <> ""
                        R_name = R_name & strGrade
                    Case Else
                        R_name = R_name & strJyouken
                End Select

            Else
                R_name = strShubetu & strJyouken
            End If


            R_name = Mid(R_name, 1, 10)


            '-----------------------タイトル作成-----------------------
            R_info = Format(R_date, "yyyy年M月d日") & F_chengeYoubi(R_date)
            R_info = R_info & " " & R_zyo & R_no & "レース"

            ' HassoTime is read as four characters "hhmm": "1540" becomes "15:40".
            R_info = R_info & " " & Mid(adoD.Fields("HassoTime").Value, 1, 2) & ":" & Mid(adoD.Fields("HassoTime").Value, 3, 2) & "発走"

            R_info = R_info & " " & R_name

            Select Case R_siba
                Case 0
                    R_info = R_info & " ダート" & R_kyori & "m"
                Case 1
                    R_info = R_info & " 芝" & R_kyori & "m"
            End Select


            ' The title has two lines: date, venue, race, start time, name and course on the
            ' first, and type, condition, symbol and weight rule on the second.
            R_info = R_info & vbCrLf & strShubetu

            R_info = R_info & " " & strJyouken & strKigou & strSex


            ' This test is separate from the turf/dirt test above. Codes above 50 set the
            ' "syougai" flag while still counting as dirt in R_siba.
            If adoD.Fields("TrackCD").Value > 50 Then
                R_syougai = "syougai"
            Else
                R_syougai = ""
            End If

            '-----------------------Umaテーブル読込み-----------------------
        Else
            funSyutuRead = False
            adoD.Close()
            dbCon01.Close()
            Exit Function
        End If

        adoD.Close()


        strAnswer = "SELECT * FROM UMA_RACE"
        strAnswer = strAnswer & " WHERE Year = '" & Format(R_date, "yyyy") & "' AND "
        strAnswer = strAnswer & "MonthDay = '" & Format(R_date, "MMdd") & "' AND "
        ' Rows with horse number "00" are excluded, so only numbered entries are counted against
        ' R_tousuu.
        strAnswer = strAnswer & "Umaban <> '00' AND "
        strAnswer = strAnswer & "JyoCD = '" & Replace(R_zyoCode, "'", "''") & "' AND "
        strAnswer = strAnswer & "RaceNum = '" & Format(tarRace, "00") & "'"

        adoD.Open(strAnswer, dbCon01, 1, 3)

        ' The entry list is accepted only when the matching rows equal the registered count in
        ' TorokuTosu. A partial list returns False before any horse data is written.
        If adoD.RecordCount <> R_tousuu Then
            funSyutuRead = False
            adoD.Close()
            dbCon01.Close()
            Exit Function
        End If

        Do Until adoD.EOF

            ' Each horse is stored at the index of its own horse number. The history loops below
            ' walk indexes 1 to R_tousuu, so they expect the horse numbers to run from 1 to
            ' R_tousuu.
            U_no = adoD.Fields("Umaban").Value

            U_KettoNum(U_no) = adoD.Fields("KettoNum").Value

            U_name(U_no) = Trim(adoD.Fields("Bamei").Value)

            U_waku(U_no, 0) = adoD.Fields("Wakuban").Value

            ' Combines the first character of the sex name with the age formatted by "##". Barei
            ' "03" gives CInt 3, so the age part is "3".
            U_seirei(U_no) = Mid((objCodeConv.GetCodeName("2202", adoD.Fields("SexCD").Value, "1")), 1, 1) & Format(CInt(adoD.Fields("Barei").Value), "##")

            U_kisyu(U_no, 0) = adoD.Fields("KisyuRyakusyo").Value
            ' Futan is stored in tenths, so a value of 560 becomes 56. The same conversion is used
            ' for past runs.
            U_hutan(U_no, 0) = adoD.Fields("Futan").Value / 10

            ' Slot 0 of the per-run arrays gets this race's distance, venue and date, so it lines
            ' up with the history slots 1 and up.
            U_kyori(U_no, 0) = R_kyori
            U_zyo(U_no, 0) = R_zyo
            U_date(U_no, 0) = R_date

            adoD.MoveNext()
        Loop

        adoD.Close()
        frm00Main.StatusLabel1.Text = "出走表読込完了"
        frm00Main.Refresh()

        '-----------------------出走履歴読込み-----------------------
        For i = 1 To R_tousuu
            frm00Main.StatusLabel1.Text = "(" & i & "/" & R_tousuu & ")" & U_name(i) & "出走履歴の読込中(1/2)"
            frm00Main.Refresh()


            strAnswer = "SELECT * FROM UMA_RACE"
            ' Fetches every run of this horse by KettoNum, newest first by Year and MonthDay. Runs
            ' on the same day are in no fixed order.
            strAnswer = strAnswer & " WHERE KettoNum = '" & Replace(U_KettoNum(i), "'", "''") & "' "
            strAnswer = strAnswer & " ORDER BY Year DESC,MonthDay DESC"

            adoD.Open(strAnswer, dbCon01, 1, 3)

            ' RirekiNo counts only the runs that are kept, so the history slots for each horse
            ' fill from 1 with no gaps.
            RirekiNo = 0

            If adoD.RecordCount > 0 Then


                ' The loop runs RecordCount times, and MoveNext at its end executes for every row,
                ' kept or skipped, so the cursor stays in step with j.
                For j = 0 To adoD.RecordCount - 1

                    ' Rows with a null Futan are skipped entirely and use no history slot.
                    If IsDBNull(adoD.Fields("Futan").Value) = False Then

                        ' Builds the text "Year/MM/DD" from Year and MonthDay and converts it
                        ' implicitly to a Date, so it can be compared with R_date.
                        datWork = adoD.Fields("Year").Value & "/" & Mid(adoD.Fields("MonthDay").Value, 1, 2) & "/" & Mid(adoD.Fields("MonthDay").Value, 3, 2)

                        ' Only runs strictly before this race's date are kept, so this race's own
                        ' row and any later ones are excluded, and no more than lngMaxRireki runs.
                        If R_date > datWork And RirekiNo < lngMaxRireki Then '出走情報なのか
                            ' Only rows whose DataKubun is "7", "A" or "B" take a slot. Any other
                            ' value is passed over without advancing RirekiNo.
                            If adoD.Fields("DataKubun").Value = "7" Or adoD.Fields("DataKubun").Value = "A" Or adoD.Fields("DataKubun").Value = "B" Then '情報が確定なのか

                                RirekiNo = RirekiNo + 1
                                U_date(i, RirekiNo) = datWork

                                ' The raw JyoCD is kept because the second pass below uses it to
                                ' find the matching RACE row.
                                U_zyoCode(i, RirekiNo) = adoD.Fields("JyoCD").Value

                                ' A numeric code of 10 or less gets the "Ｊ" prefix, the same form
                                ' as R_zyo. Larger numeric codes and non-numeric codes get the
                                ' plain venue name.
                                If IsNumeric(adoD.Fields("JyoCD").Value) = True Then

                                    Select Case CInt(adoD.Fields("JyoCD").Value)
                                        Case Is <= 10 '中央競馬所属
                                            U_zyo(i, RirekiNo) = "Ｊ" & objCodeConv.GetCodeName("2001", adoD.Fields("JyoCD").Value, 3)
                                        Case Else 'ローカル
                                            U_zyo(i, RirekiNo) = objCodeConv.GetCodeName("2001", adoD.Fields("JyoCD").Value, 3)
                                    End Select

                                Else
                                    U_zyo(i, RirekiNo) = objCodeConv.GetCodeName("2001", adoD.Fields("JyoCD").Value, 3)
                                End If


                                U_rno(i, RirekiNo) = adoD.Fields("RaceNum").Value
                                U_waku(i, RirekiNo) = adoD.Fields("Wakuban").Value
                                U_no02(i, RirekiNo) = adoD.Fields("Umaban").Value

                                If IsDBNull(adoD.Fields("Futan").Value) = False Then
                                    U_hutan(i, RirekiNo) = adoD.Fields("Futan").Value / 10
                                End If

                                If IsDBNull(adoD.Fields("KisyuRyakusyo").Value) = False Then
                                    U_kisyu(i, RirekiNo) = adoD.Fields("KisyuRyakusyo").Value
                                End If

                                ' When BaTaijyu is not numeric, the weight slot is left as
                                ' setRedim left it.
                                If IsNumeric(adoD.Fields("BaTaijyu").Value) = True Then
                                    U_taizyu(i, RirekiNo) = adoD.Fields("BaTaijyu").Value
                                End If

                                If IsNumeric(adoD.Fields("KakuteiJyuni").Value) = True Then
                                    U_cyaku(i, RirekiNo) = adoD.Fields("KakuteiJyuni").Value

                                End If


                                ' Finish time, last-three-furlong time, popularity, margin and
                                ' passing order are filled only when KakuteiJyuni is numeric.
                                ' Otherwise those slots stay untouched.
                                If IsNumeric(adoD.Fields("KakuteiJyuni").Value) = True Then
                                    strWork = adoD.Fields("Time").Value
                                    ' Time is read as "mssf": minutes, then seconds, then tenths.
                                    ' "1345" gives 1 × 60 + 34 + 5/10 = 94.5.
                                    U_time(i, RirekiNo) = CDbl(Mid(strWork, 1, 1)) * 60 + CDbl(Mid(strWork, 2, 2)) + CDbl(Mid(strWork, 4, 1)) / 10
                                    ' HaronTimeL3 is read as "ssf": "345" gives 34 + 0.5 = 34.5.
                                    U_3f(i, RirekiNo) = CDbl(Mid(adoD.Fields("HaronTimeL3").Value, 1, 2)) + CDbl(Mid(adoD.Fields("HaronTimeL3").Value, 3, 1)) / 10

                                    U_ninki(i, RirekiNo) = CInt(adoD.Fields("Ninki").Value)
                                    ' TimeDiff is a sign followed by "ssf". "+012" gives 1.2, and
                                    ' "-005" gives 0.5, which the next test negates to -0.5.
                                    U_cyakusa(i, RirekiNo) = CDbl(Mid(adoD.Fields("TimeDiff").Value, 2, 2)) + CDbl(Mid(adoD.Fields("TimeDiff").Value, 4, 1)) / 10

                                    If Mid(adoD.Fields("TimeDiff").Value, 1, 1) = "-" Then
                                        U_cyakusa(i, RirekiNo) = U_cyakusa(i, RirekiNo) * -1
                                    End If

                                    ' Corner positions of "00" are skipped and the rest are packed
                                    ' from index 1. Positions "00", "00", "05", "03" give
                                    ' U_tuka(i,1)=5 and U_tuka(i,2)=3.
                                    tukaNo = 0
                                    For jj = 1 To 4
                                        If adoD.Fields("Jyuni" & jj & "c").Value <> "00" Then
                                            tukaNo = tukaNo + 1
                                            U_tuka(i, tukaNo, RirekiNo) = CInt(adoD.Fields("Jyuni" & jj & "c").Value)
                                        End If
                                    Next

                                End If

                            End If

                        End If
                    End If

                    adoD.MoveNext()
                Next

            End If

            adoD.Close()
        Next

        ' The second pass adds race-level details to each stored past run: field size, distance,
        ' surface, name and going. Slots with an empty U_zyo were never filled and are not
        ' queried.
        For i = 1 To R_tousuu

            frm00Main.StatusLabel1.Text = "(" & i & "/" & R_tousuu & ")" & U_name(i) & "出走履歴の読込中(2/2)"
            frm00Main.Refresh()

            For j = 1 To lngMaxRireki

                If U_zyo(i, j) <> "" Then

                    strAnswer = "SELECT * FROM RACE"
                    strAnswer = strAnswer & " WHERE Year = '" & Format(U_date(i, j), "yyyy") & "' AND "
                    strAnswer = strAnswer & "MonthDay = '" & Format(U_date(i, j), "MMdd") & "' AND "
                    strAnswer = strAnswer & "JyoCD = '" & Replace(U_zyoCode(i, j), "'", "''") & "' AND "
                    ' Unlike R_code, the race number is padded to two digits here, so it matches
                    ' the text RaceNum column.
                    strAnswer = strAnswer & "RaceNum = '" & Format(U_rno(i, j), "00") & "'"

                    adoD.Open(strAnswer, dbCon01, 1, 3)
                    ' Only a single matching race row is used. Zero or several matches leave that
                    ' slot without race details, but the loop still moves on to the next slot.
                    If adoD.RecordCount = 1 Then

                        U_tousuu(i, j) = adoD.Fields("TorokuTosu").Value
                        U_kyori(i, j) = adoD.Fields("Kyori").Value

                        Select Case CInt(adoD.Fields("TrackCD").Value)
                            Case Is <= 22 '芝コース
                                U_siba(i, j) = 1
                            Case Else 'ダートコース
                                U_siba(i, j) = 0
                        End Select

                        ' strJyouken is reset here, so when all five condition codes are 0 the
                        ' name gets no condition text.
                        strNameRy = Trim(adoD.Fields("Ryakusyo6").Value)
                        strJyouken = ""

                        For k = 1 To 5
                            If adoD.Fields("JyokenCD" & k).Value <> 0 Then
                                strJyouken = objCodeConv.GetCodeName("2007", adoD.Fields("JyokenCD" & k).Value, "1")
                                Exit For
                            End If
                        Next

                        strSex = objCodeConv.GetCodeName("2008", adoD.Fields("JyuryoCD").Value, "1")

                        Select Case adoD.Fields("GradeCD").Value
                            Case "A", "B", "C", "D"
                                strGrade = Mid(objCodeConv.GetCodeName("2003", adoD.Fields("GradeCD").Value, "1"), 1, 2)
                            Case Else
                                strGrade = ""

                        End Select

                        strShubetu = objCodeConv.GetCodeName("2005", adoD.Fields("SyubetuCD").Value, "3")
                        strKigou = objCodeConv.GetCodeName("2006", adoD.Fields("KigoCD").Value, "1")

                        If strNameRy <> "" Then

                            U_rname(i, j) = strNameRy

                            Select Case strGrade
                                Case <> ""
                                    U_rname(i, j) = U_rname(i, j) & strGrade
                                Case Else
                                    U_rname(i, j) = U_rname(i, j) & strJyouken
                            End Select

                        Else
                            U_rname(i, j) = strShubetu & strJyouken


                        End If

                        U_rname(i, j) = Mid(U_rname(i, j), 1, 10)


                        ' The turf going code is used when it is nonzero, and the dirt going code
                        ' otherwise.
                        If adoD.Fields("SibaBabaCD").Value <> 0 Then
                            U_baba(i, j) = adoD.Fields("SibaBabaCD").Value
                        Else
                            U_baba(i, j) = adoD.Fields("DirtBabaCD").Value
                        End If


                    End If

                    adoD.Close()

                End If
            Next
        Next

        ' The result is set to True before the connection is closed, and only after both history
        ' passes have finished for every horse.
        funSyutuRead = True
        dbCon01.Close()

    End Function
    ''' <summary>
    ''' Fills the same globals as funSyutuRead, but loads the whole RACE and UMA_RACE tables into
    ''' DataSets through strConnectString and selects rows with DataView filter strings. Its filters
    ''' insert JyoCD and KettoNum without doubling quotes.
    ''' </summary>
    Private Function funSyutuRead_bak(ByVal tarZyo As String, ByVal tarDate As Date, ByVal tarRace As Integer) As Boolean

        Dim strAnswer As String
        Dim strSex As String
        Dim strJyouken As String
        Dim strGrade As String
        Dim strShubetu As String
        Dim strKigou As String
        Dim strWork As String
        Dim strNameRy As String
        Dim datWork As Date
        Dim RirekiNo As Integer
        Dim tukaNo As Integer

        Call setRedim(18, lngMaxRireki)

        '-----------------------レース情報読込み-----------------------
        R_zyoCode = F_convertZyoJRA("Ｊ" & tarZyo)
        R_zyo = "Ｊ" & tarZyo

        R_code = R_zyo & Format(tarDate, "yyyyMMdd") & tarRace
        R_date = tarDate
        R_no = tarRace

        frm00Main.StatusLabel1.Text = "出走表読込中・・・"
        frm00Main.Refresh()

        Dim oleCon As New OleDb.OleDbConnection(strConnectString)
        strAnswer = "SELECT * FROM RACE"
        Dim oleAda As New OleDb.OleDbDataAdapter(strAnswer, oleCon)
        Dim oleDs As New DataSet("dsBaba")
        Dim oleDv As DataView

        ' Fill opens and closes the connection by itself, and the rows are then filtered in memory
        ' by the view below.
        oleAda.Fill(oleDs, "dsBaba")

        strAnswer = "Year = '" & Format(R_date, "yyyy") & "' AND "
        strAnswer = strAnswer & "MonthDay = '" & Format(R_date, "MMdd") & "' AND "
        strAnswer = strAnswer & "JyoCD = '" & R_zyoCode & "' AND "
        strAnswer = strAnswer & "RaceNum = '" & Format(tarRace, "00") & "'"

        oleDv = New DataView(oleDs.Tables("dsBaba"), strAnswer, "", DataViewRowState.CurrentRows)


        If oleDv.Count > 0 Then

            ' This test rejects DataKubun 1 with no booKanri exception. It also leaves R_syougai
            ' untouched, since the code that sets it exists only in funSyutuRead.
            If oleDv.Item(0)("DataKubun") = 1 Then
                funSyutuRead_bak = False
                oleCon.Close()
                Exit Function
            End If


            R_tousuu = oleDv.Item(0)("TorokuTosu")
            R_kyori = oleDv.Item(0)("Kyori")


            Select Case CInt(oleDv.Item(0)("TrackCD"))
                Case Is <= 22 '芝コース
                    R_siba = 1
                Case Else 'ダートコース
                    R_siba = 0
            End Select

            strNameRy = Trim(oleDv.Item(0)("Ryakusyo6"))

            For i = 1 To 5
                If oleDv.Item(0)("JyokenCD" & i) <> 0 Then
                    strJyouken = objCodeConv.GetCodeName("2007", oleDv.Item(0)("JyokenCD" & i), "1")
                    Exit For
                End If
            Next

            strSex = objCodeConv.GetCodeName("2008", oleDv.Item(0)("JyuryoCD"), "1")

            Select Case oleDv.Item(0)("GradeCD")
                Case "A", "B", "C", "D"
                    strGrade = Mid(objCodeConv.GetCodeName("2003", oleDv.Item(0)("GradeCD"), "1"), 1, 2)
                Case Else
                    strGrade = ""

            End Select

            strShubetu = objCodeConv.GetCodeName("2005", oleDv.Item(0)("SyubetuCD"), "3")
            strKigou = objCodeConv.GetCodeName("2006", oleDv.Item(0)("KigoCD"), "1")

            If strNameRy <> "" Then

                R_name = strNameRy

                Select Case strGrade
                    Case <> ""
                        R_name = R_name & strGrade
                    Case Else
                        R_name = R_name & strJyouken
                End Select

            Else
                R_name = strShubetu & strJyouken
            End If


            R_name = Mid(R_name, 1, 10)


            '-----------------------タイトル作成-----------------------
            R_info = Format(R_date, "yyyy年M月d日") & F_chengeYoubi(R_date)
            R_info = R_info & " " & R_zyo & R_no & "レース"

            R_info = R_info & " " & Mid(oleDv.Item(0)("HassoTime"), 1, 2) & ":" & Mid(oleDv.Item(0)("HassoTime"), 3, 2) & "発走"

            R_info = R_info & " " & R_name

            Select Case R_siba
                Case 0
                    R_info = R_info & " ダート" & R_kyori & "m"
                Case 1
                    R_info = R_info & " 芝" & R_kyori & "m"
            End Select


            R_info = R_info & vbCrLf & strShubetu

            R_info = R_info & " " & strJyouken & strKigou & strSex


            '-----------------------Umaテーブル読込み-----------------------
        Else
            funSyutuRead_bak = False
            oleCon.Close()
            Exit Function

        End If


        oleCon.Close()
        '-----------------------Umaテーブル読込み-----------------------
        oleCon = New OleDb.OleDbConnection(strConnectString)
        strAnswer = "SELECT * FROM UMA_RACE"
        oleAda = New OleDb.OleDbDataAdapter(strAnswer, oleCon)
        oleDs = New DataSet("dsBaba")
        oleAda.Fill(oleDs, "dsBaba")

        strAnswer = "Year = '" & Format(R_date, "yyyy") & "' AND "
        strAnswer = strAnswer & "MonthDay = '" & Format(R_date, "MMdd") & "' AND "
        strAnswer = strAnswer & "Umaban <> '00' AND "
        strAnswer = strAnswer & "JyoCD = '" & R_zyoCode & "' AND "
        strAnswer = strAnswer & "RaceNum = '" & Format(tarRace, "00") & "'"
        oleDv = New DataView(oleDs.Tables("dsBaba"), strAnswer, "", DataViewRowState.CurrentRows)



        If oleDv.Count <> R_tousuu Then
            funSyutuRead_bak = False
            oleCon.Close()
            Exit Function
        End If


        ' The rows are read by their position in the view (0 to R_tousuu − 1), but each one is
        ' stored at its own horse number, as in funSyutuRead.
        For i = 0 To R_tousuu - 1

            U_no = oleDv.Item(i)("Umaban")

            U_KettoNum(U_no) = oleDv.Item(i)("KettoNum")

            U_name(U_no) = Trim(oleDv.Item(i)("Bamei"))

            U_waku(U_no, 0) = oleDv.Item(i)("Wakuban")


            U_seirei(U_no) = Mid((objCodeConv.GetCodeName("2202", oleDv.Item(i)("SexCD"), "1")), 1, 1) & Format(CInt(oleDv.Item(i)("Barei")), "##")

            U_kisyu(U_no, 0) = oleDv.Item(i)("KisyuRyakusyo")
            U_hutan(U_no, 0) = oleDv.Item(i)("Futan") / 10

            U_kyori(U_no, 0) = R_kyori
            U_zyo(U_no, 0) = R_zyo
            U_date(U_no, 0) = R_date

        Next

        oleCon.Close()
        frm00Main.StatusLabel1.Text = "出走表読込完了"
        frm00Main.Refresh()

        '-----------------------出走履歴読込み-----------------------
        oleCon = New OleDb.OleDbConnection(strConnectString)
        strAnswer = "SELECT * FROM UMA_RACE"
        ' The full UMA_RACE table is loaded once, sorted newest first. Each horse's view gives no
        ' sort of its own and uses the row order of this fill.
        strAnswer = strAnswer & " ORDER BY Year DESC,MonthDay DESC"
        oleAda = New OleDb.OleDbDataAdapter(strAnswer, oleCon)
        oleDs = New DataSet("dsUma")
        oleAda.Fill(oleDs, "dsUma")


        For i = 1 To R_tousuu
            frm00Main.StatusLabel1.Text = "(" & i & "/" & R_tousuu & ")" & U_name(i) & "出走履歴の読込中(1/2)"
            frm00Main.Refresh()

            strAnswer = "KettoNum = '" & U_KettoNum(i) & "'"
            oleDv = New DataView(oleDs.Tables("dsUma"), strAnswer, "", DataViewRowState.CurrentRows)
            RirekiNo = 0

            If oleDv.Count > 0 Then

                For j = 0 To oleDv.Count - 1

                    datWork = oleDv.Item(j)("Year") & "/" & Mid(oleDv.Item(j)("MonthDay"), 1, 2) & "/" & Mid(oleDv.Item(j)("MonthDay"), 3, 2)

                    ' As in funSyutuRead, only runs strictly before this race are kept, up to lngMaxRireki.
                    If R_date > datWork And RirekiNo < lngMaxRireki Then '出走情報なのか
                        If oleDv.Item(j)("DataKubun") = "7" Or oleDv.Item(j)("DataKubun") = "A" Or oleDv.Item(j)("DataKubun") = "B" Then '情報が確定なのか

                            RirekiNo = RirekiNo + 1
                            U_date(i, RirekiNo) = datWork

                            U_zyoCode(i, RirekiNo) = oleDv.Item(j)("JyoCD")
                            If IsNumeric(oleDv.Item(j)("JyoCD")) = True Then

                                Select Case CInt(oleDv.Item(j)("JyoCD"))
                                    Case Is <= 10 '中央競馬所属
                                        U_zyo(i, RirekiNo) = "Ｊ" & objCodeConv.GetCodeName("2001", oleDv.Item(j)("JyoCD"), 3)
                                    Case Else 'ローカル
                                        U_zyo(i, RirekiNo) = objCodeConv.GetCodeName("2001", oleDv.Item(j)("JyoCD"), 3)
                                End Select

                            Else
                                U_zyo(i, RirekiNo) = objCodeConv.GetCodeName("2001", oleDv.Item(j)("JyoCD"), 3)
                            End If



                            U_rno(i, RirekiNo) = oleDv.Item(j)("RaceNum")
                            U_waku(i, RirekiNo) = oleDv.Item(j)("Wakuban")
                            U_no02(i, RirekiNo) = oleDv.Item(j)("Umaban")
                            U_hutan(i, RirekiNo) = oleDv.Item(j)("Futan") / 10
                            U_kisyu(i, RirekiNo) = oleDv.Item(j)("KisyuRyakusyo")

                            If IsNumeric(oleDv.Item(j)("BaTaijyu")) = True Then
                                U_taizyu(i, RirekiNo) = oleDv.Item(j)("BaTaijyu")
                            End If
                            U_cyaku(i, RirekiNo) = oleDv.Item(j)("KakuteiJyuni")


                            strWork = oleDv.Item(j)("Time")
                            U_time(i, RirekiNo) = CDbl(Mid(strWork, 1, 1)) * 60 + CDbl(Mid(strWork, 2, 2)) + CDbl(Mid(strWork, 4, 1)) / 10
                            U_3f(i, RirekiNo) = CDbl(Mid(oleDv.Item(j)("HaronTimeL3"), 1, 2)) + CDbl(Mid(oleDv.Item(j)("HaronTimeL3"), 3, 1)) / 10

                            U_ninki(i, RirekiNo) = CInt(oleDv.Item(j)("Ninki"))
                            U_cyakusa(i, RirekiNo) = CDbl(Mid(oleDv.Item(j)("TimeDiff"), 2, 2)) + CDbl(Mid(oleDv.Item(j)("TimeDiff"), 4, 1)) / 10

                            If Mid(oleDv.Item(j)("TimeDiff"), 1, 1) = "-" Then
                                U_cyakusa(i, RirekiNo) = U_cyakusa(i, RirekiNo) * -1
                            End If

                            tukaNo = 0
                            For jj = 1 To 4
                                If oleDv.Item(j)("Jyuni" & jj & "c") <> "00" Then
                                    tukaNo = tukaNo + 1
                                    U_tuka(i, tukaNo, RirekiNo) = CInt(oleDv.Item(j)("Jyuni" & jj & "c"))
                                End If
                            Next

                        End If

                    End If

                Next

            End If

        Next
        oleCon.Close()


        ' The RACE table is reloaded once into a fresh DataSet, so each history slot below is only
        ' an in-memory filter.
        oleCon = New OleDb.OleDbConnection(strConnectString)
        strAnswer = "SELECT * FROM RACE"
        oleAda = New OleDb.OleDbDataAdapter(strAnswer, oleCon)
        oleDs = New DataSet("dsUma")
        oleAda.Fill(oleDs, "dsUma")

        For i = 1 To R_tousuu

            frm00Main.StatusLabel1.Text = "(" & i & "/" & R_tousuu & ")" & U_name(i) & "出走履歴の読込中(2/2)"
            frm00Main.Refresh()

            For j = 1 To lngMaxRireki

                If U_zyo(i, j) <> "" Then

                    strAnswer = "Year = '" & Format(U_date(i, j), "yyyy") & "' AND "
                    strAnswer = strAnswer & "MonthDay = '" & Format(U_date(i, j), "MMdd") & "' AND "
                    strAnswer = strAnswer & "JyoCD = '" & U_zyoCode(i, j) & "' AND "
                    strAnswer = strAnswer & "RaceNum = '" & Format(U_rno(i, j), "00") & "'"

                    oleDv = New DataView(oleDs.Tables("dsUma"), strAnswer, "", DataViewRowState.CurrentRows)
                    ' As in funSyutuRead, a slot gets race details only when exactly one RACE row
                    ' matches.
                    If oleDv.Count = 1 Then

                        U_tousuu(i, j) = oleDv.Item(0)("TorokuTosu")
                        U_kyori(i, j) = oleDv.Item(0)("Kyori")


                        Select Case CInt(oleDv.Item(0)("TrackCD"))
                            Case Is <= 22 '芝コース
                                U_siba(i, j) = 1
                            Case Else 'ダートコース
                                U_siba(i, j) = 0
                        End Select

                        strNameRy = Trim(oleDv.Item(0)("Ryakusyo6"))
                        strJyouken = ""

                        For k = 1 To 5
                            If oleDv.Item(0)("JyokenCD" & k) <> 0 Then
                                strJyouken = objCodeConv.GetCodeName("2007", oleDv.Item(0)("JyokenCD" & k), "1")
                                Exit For
                            End If
                        Next

                        strSex = objCodeConv.GetCodeName("2008", oleDv.Item(0)("JyuryoCD"), "1")

                        Select Case oleDv.Item(0)("GradeCD")
                            Case "A", "B", "C", "D"
                                strGrade = Mid(objCodeConv.GetCodeName("2003", oleDv.Item(0)("GradeCD"), "1"), 1, 2)
                            Case Else
                                strGrade = ""

                        End Select

                        strShubetu = objCodeConv.GetCodeName("2005", oleDv.Item(0)("SyubetuCD"), "3")
                        strKigou = objCodeConv.GetCodeName("2006", oleDv.Item(0)("KigoCD"), "1")

                        If strNameRy <> "" Then

                            U_rname(i, j) = strNameRy

                            Select Case strGrade
                                Case <> ""
                                    U_rname(i, j) = U_rname(i, j) & strGrade
                                Case Else
                                    U_rname(i, j) = U_rname(i, j) & strJyouken
                            End Select

                        Else
                            U_rname(i, j) = strShubetu & strJyouken


                        End If

                        U_rname(i, j) = Mid(U_rname(i, j), 1, 10)


                        ' The going is taken from the turf code when it is nonzero, and from the
                        ' dirt code otherwise.
                        If oleDv.Item(0)("SibaBabaCD") <> 0 Then
                            U_baba(i, j) = oleDv.Item(0)("SibaBabaCD")
                        Else
                            U_baba(i, j) = oleDv.Item(0)("DirtBabaCD")
                        End If

                    End If

                End If

            Next

        Next

        oleCon.Close()

        ' Returns True only after both passes complete. Unlike funSyutuRead, it touches no ADO
        ' connection.
        funSyutuRead_bak = True
    End Function
End Module
