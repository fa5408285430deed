''' <summary>
''' drawTaisen finds races that two or more of the R_tousuu runners both ran, by matching venue,
''' date and race number across the past-run arrays U_zyo, U_date and U_rno. It encodes each such
''' race as a key of venue, yyMMdd date and two-digit race number, drops repeats and sorts the keys
''' newest first into TaisenRaceZyun. WriteGridTaisen then fills frm00Main.gridTaisen with one row
''' per runner and one column per key, showing each runner's finish and index in that race. The
''' arrays are module-level and reused across calls, and keys are read back by character position.
''' </summary>
Module Module21

    Private booRt As Boolean
    Private tarNo As Long
    Private RirekiNo As Long
    Private TaisenRace() As String
    Private TaisenRaceZyun() As String

    '//--------------------------------------------------
    Sub drawTaisen()
        ' When booKanri is True no handler is installed, so errors go up to the caller instead of
        ' showing the errShori message.
        If booKanri = False Then
            On Error GoTo errShori
        End If
        ' Index 0 is never used: keyCount starts at 1, and after each key the array grows by one,
        ' so its last slot is always an empty spare and UBound is the key count plus one.
        ReDim TaisenRace(1)
        Dim jOffset As Integer
        Dim q2 As Long
        Dim qweek1, qweek2 As Date
        Dim jyunjo As Long
        Dim tarKey As String
        Dim keyCount As Long = 1
        Dim lastTarNo As Long
        Dim RirekiNo2 As Long
        ' The last runner has no later runner to pair with, so the outer scan stops one short;
        ' with fewer than two runners it does not run at all.
        lastTarNo = R_tousuu - 1
        tarNo = 1
        Do While tarNo <= lastTarNo
            RirekiNo = 1
            Do While RirekiNo <= lngMaxRireki
                ' Only later runners are compared, since each pair with an earlier runner was
                ' already checked while that runner was tarNo.
                For q2 = tarNo + 1 To R_tousuu
                    For RirekiNo2 = 1 To lngMaxRireki
                        ' A shared race needs the same venue, date and race number in any slot of
                        ' the two runners; the non-empty venue test keeps two unused slots from
                        ' matching each other.
                        If U_zyo(tarNo, RirekiNo) = U_zyo(q2, RirekiNo2) And _
                               U_date(tarNo, RirekiNo) = U_date(q2, RirekiNo2) And _
                               U_rno(tarNo, RirekiNo) = U_rno(q2, RirekiNo2) And _
                               U_zyo(tarNo, RirekiNo) <> "" And U_zyo(q2, RirekiNo2) <> "" Then
                            ' The key is the venue text, then yyMMdd, then the race number padded
                            ' to two digits; race 7 at a three-character venue ends in 07 at
                            ' characters 10–11.
                            TaisenRace(keyCount) = U_zyo(tarNo, RirekiNo) & Format(U_date(tarNo, RirekiNo), "yyMMdd") _
                                                & Format(U_rno(tarNo, RirekiNo), "00")
                            keyCount = keyCount + 1
                            ReDim Preserve TaisenRace(keyCount)
                            Exit For
                        End If
                    Next RirekiNo2
                    ' After Exit For, RirekiNo2 holds the matched slot; with no match it ends at
                    ' lngMaxRireki + 1. A match below the last slot stops the scan of further
                    ' runners. Any duplicates are blanked below.
                    If RirekiNo2 < lngMaxRireki Then
                        Exit For
                    End If
                Next q2
                RirekiNo = RirekiNo + 1
            Loop
            tarNo = tarNo + 1
        Loop

        ' Every later copy of a key is blanked, so only its first occurrence survives; the cost
        ' grows with the square of the key count.
        For tarNo = 1 To UBound(TaisenRace)
            For q2 = tarNo + 1 To UBound(TaisenRace)
                If TaisenRace(tarNo) = TaisenRace(q2) Then
                    TaisenRace(q2) = ""
                End If
            Next q2
        Next tarNo

        keyCount = 0
        ' Packs the kept keys into TaisenRaceZyun(1..keyCount), leaving slot 0 unused, and keyCount ends
        ' as the race count.
        For tarNo = 1 To UBound(TaisenRace)
            If TaisenRace(tarNo) <> "" Then
                keyCount = keyCount + 1
                ReDim Preserve TaisenRaceZyun(keyCount)
                TaisenRaceZyun(keyCount) = TaisenRace(tarNo)
            End If
        Next tarNo
        ' Insertion sort, newest date first. Slot 1 alone is already in order, so it starts at
        ' slot 2, and equal dates keep their scan order. With an older key in slot 1 and a newer
        ' one in slot 2, the newer one moves to slot 1.
        If keyCount > 0 Then
            For tarNo = 2 To UBound(TaisenRaceZyun)
                ' A venue starting with Ｊ is three characters long, which moves the date and race
                ' number one character right; any other venue is taken as two characters.
                If Mid(TaisenRaceZyun(tarNo), 1, 1) = "Ｊ" Then
                    jOffset = 1
                Else
                    jOffset = 0
                End If
                ' The six date digits are rebuilt as yy/MM/dd text and converted with CDate so the
                ' keys compare as dates.
                qweek2 = CDate(Mid(TaisenRaceZyun(tarNo), 3 + jOffset, 2) & "/" & Mid(TaisenRaceZyun(tarNo), 5 + jOffset, 2) _
                                & "/" & Mid(TaisenRaceZyun(tarNo), 7 + jOffset, 2))
                For q2 = 1 To tarNo - 1
                    If Mid(TaisenRaceZyun(q2), 1, 1) = "Ｊ" Then
                        jOffset = 1
                    Else
                        jOffset = 0
                    End If
                    qweek1 = CDate(Mid(TaisenRaceZyun(q2), 3 + jOffset, 2) & "/" & Mid(TaisenRaceZyun(q2), 5 + jOffset, 2) _
                                    & "/" & Mid(TaisenRaceZyun(q2), 7 + jOffset, 2))
                    ' At the first earlier key with an older date, the keys from there up to tarNo
                    ' − 1 shift right by one and the current key drops into the gap.
                    If qweek1 < qweek2 Then
                        tarKey = TaisenRaceZyun(tarNo)
                        For jyunjo = tarNo To q2 Step -1
                            TaisenRaceZyun(jyunjo) = TaisenRaceZyun(jyunjo - 1)
                        Next jyunjo
                        TaisenRaceZyun(q2) = tarKey
                        Exit For
                    End If
                Next q2
            Next tarNo
        End If
        '同時出力

        Call WriteGridTaisen(keyCount)
        ' Exit Sub keeps the normal path from running into the error handler.
        Exit Sub
errShori:
        On Error GoTo 0
        MsgBox("Error-Taisen-01")
    End Sub
    ''' <summary>
    ''' taiCount is the number of keys drawTaisen packed; when it is zero, TaisenRaceZyun is never
    ''' read and only the seven fixed columns appear.
    ''' </summary>
    Private Sub WriteGridTaisen(ByVal taiCount As Integer)
        Dim jOffset As Integer
        Dim qweek1 As Date
        Dim raceNo As Integer
        Dim zyo As String
        Dim sibaDa As String
        Dim kyori As Integer
        Dim q1, q2 As Integer
        Dim vLoop As Integer
        With frm00Main.gridTaisen
            .AllowUserToAddRows = False
            If taiCount > 0 Then
                ' Seven fixed columns (0 frame, 1 number, 2 sirusi, 3 name, 4 wins, 5 losses, 6
                ' rate) plus one per race key, so race k goes in column k + 6.
                .ColumnCount = 7 + UBound(TaisenRaceZyun)
            Else
                .ColumnCount = 7
            End If

            ' With user-added rows turned off this gives rows 0 to R_tousuu: runner n goes in row
            ' n − 1, and the last row stays blank.
            .RowCount = R_tousuu + 1
            For q1 = 0 To .ColumnCount - 1
                ' The column-level setting outranks the grid-wide WrapMode set below, so cells
                ' wrap unless their own style turns wrapping off, as the name cells do.
                .Columns(q1).DefaultCellStyle.WrapMode = DataGridViewTriState.True
            Next q1
            '行ヘッダーは不可視
            .RowHeadersVisible = False
            'ヘッダーおよびすべての列を中央揃えにする
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            '選択されたセルの色を変更する（セル内の文字列が読みやすいように）
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Blue
            'セルのフォントを変更する
            .DefaultCellStyle.Font = New Font("MSゴシック", 9)
            '折り返ししない
            .DefaultCellStyle.WrapMode = DataGridViewTriState.False
            .ReadOnly = True
            '列ヘッダーテキストを設定する
            .Columns(4).HeaderText = "勝"
            .Columns(5).HeaderText = "負"
            .Columns(6).HeaderText = "率"

        End With
        For q1 = 1 To R_tousuu
            frm00Main.gridTaisen.Item(0, q1 - 1).Value = U_waku(q1, 0)
            frm00Main.gridTaisen.Item(0, q1 - 1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Frame 1 keeps the default colors; the colors of the grid's last race are cleared first.
            frm00Main.gridTaisen.Item(0, q1 - 1).Style.BackColor = System.Drawing.Color.Empty
            frm00Main.gridTaisen.Item(0, q1 - 1).Style.ForeColor = System.Drawing.Color.Empty
            ' Frames 2 to 8 get fixed colors; frame 1 and any other value keep the cleared
            ' defaults.
            Select Case U_waku(q1, 0)
                Case 1
                Case 2
                    frm00Main.gridTaisen.Item(0, q1 - 1).Style.BackColor = System.Drawing.Color.Black
                    frm00Main.gridTaisen.Item(0, q1 - 1).Style.ForeColor = System.Drawing.Color.White
                Case 3
                    frm00Main.gridTaisen.Item(0, q1 - 1).Style.BackColor = System.Drawing.Color.Red
                Case 4
                    frm00Main.gridTaisen.Item(0, q1 - 1).Style.BackColor = System.Drawing.Color.LightBlue
                Case 5
                    frm00Main.gridTaisen.Item(0, q1 - 1).Style.BackColor = System.Drawing.Color.LightYellow
                Case 6
                    frm00Main.gridTaisen.Item(0, q1 - 1).Style.BackColor = System.Drawing.Color.LightGreen
                Case 7
                    frm00Main.gridTaisen.Item(0, q1 - 1).Style.BackColor = System.Drawing.Color.Orange
                Case 8
                    frm00Main.gridTaisen.Item(0, q1 - 1).Style.BackColor = System.Drawing.Color.Pink
            End Select
            frm00Main.gridTaisen.Item(1, q1 - 1).Value = q1
            frm00Main.gridTaisen.Item(1, q1 - 1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            frm00Main.gridTaisen.Item(2, q1 - 1).Value = sirusi(q1)
            frm00Main.gridTaisen.Item(2, q1 - 1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            frm00Main.gridTaisen.Item(3, q1 - 1).Value = U_name(q1)
            frm00Main.gridTaisen.Item(3, q1 - 1).Style.Font = New Font("MSゴシック", 10, FontStyle.Bold)
            frm00Main.gridTaisen.Item(3, q1 - 1).Style.WrapMode = DataGridViewTriState.False

            frm00Main.gridTaisen.Item(4, q1 - 1).Value = anaTaisen(q1, 0, 0)

            frm00Main.gridTaisen.Item(5, q1 - 1).Value = anaTaisen(q1, 0, 1)

            ' With no bouts the rate cell is left blank, which avoids dividing by zero. 3 wins and 1
            ' loss give 0.75, shown as "75%".
            If anaTaisen(q1, 0, 0) + anaTaisen(q1, 0, 1) > 0 Then
                Dim rate As Single = anaTaisen(q1, 0, 0) / (anaTaisen(q1, 0, 0) + anaTaisen(q1, 0, 1))
                frm00Main.gridTaisen.Item(6, q1 - 1).Value = Format(rate, "#0%")
            Else
                frm00Main.gridTaisen.Item(6, q1 - 1).Value = ""
            End If

        Next q1
        If taiCount > 0 Then
            For q2 = 1 To UBound(TaisenRaceZyun)
                For q1 = 1 To R_tousuu
                    ' Race cells are emptied first because a runner who did not run a race gets no
                    ' value below and would otherwise keep the grid's previous content.
                    frm00Main.gridTaisen.Item(q2 + 6, q1 - 1).Value = ""
                Next q1
            Next q2
            For vLoop = 1 To UBound(TaisenRaceZyun)
                If Mid(TaisenRaceZyun(vLoop), 1, 1) = "Ｊ" Then
                    jOffset = 1
                Else
                    jOffset = 0
                End If
                kyori = 0
                ' Venue, date and race number are cut back out of the key by position, the reverse
                ' of how drawTaisen built it.
                zyo = Mid(TaisenRaceZyun(vLoop), 1, 2 + jOffset)
                qweek1 = CDate(Mid(TaisenRaceZyun(vLoop), 3 + jOffset, 2) & "/" & Mid(TaisenRaceZyun(vLoop), 5 + jOffset, 2) _
                                & "/" & Mid(TaisenRaceZyun(vLoop), 7 + jOffset, 2))
                ' raceNo holds the race number.
                raceNo = CInt(Mid(TaisenRaceZyun(vLoop), 9 + jOffset, 2))
                ' Distance and surface come from the first runner found with this race, and kyori
                ' > 0 ends the runner scan. Slots 0 through lngMaxRireki are searched here.
                For q2 = 1 To R_tousuu
                    If kyori > 0 Then
                        Exit For
                    End If
                    For q1 = 0 To lngMaxRireki
                        If U_zyo(q2, q1) = zyo And _
                                U_date(q2, q1) = qweek1 And _
                                U_rno(q2, q1) = raceNo Then
                            kyori = U_kyori(q2, q1)
                            ' A U_siba of 0 labels the race D; any other value labels it 芝.
                            If U_siba(q2, q1) = 0 Then
                                sibaDa = "D"
                            Else
                                sibaDa = "芝"
                            End If
                            Exit For
                        End If
                    Next q1
                Next q2
                ' The header has three lines: venue, MM/dd, then surface and distance, so D and
                ' 1200 give D1200.
                frm00Main.gridTaisen.Columns(vLoop + 6).HeaderText = zyo & vbCrLf & Format(qweek1, "MM/dd") & vbCrLf & sibaDa & kyori
                For q2 = 1 To R_tousuu
                    For q1 = 0 To lngMaxRireki
                        If U_zyo(q2, q1) = zyo And _
                                U_date(q2, q1) = qweek1 And _
                                U_rno(q2, q1) = raceNo Then
                            ' The cell shows U_cyaku, then 着, then U_sisuu rounded to a whole
                            ' number by the #0 format; 3 and 51.6 give "3着 52".
                            frm00Main.gridTaisen.Item(vLoop + 6, q2 - 1).Value = U_cyaku(q2, q1) & "着 " & Format(U_sisuu(q2, q1), "#0")
                            Exit For
                        End If
                    Next q1

                Next q2
            Next vLoop
        End If
        frm00Main.gridTaisen.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        frm00Main.gridTaisen.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
        ' Mono sizes rows and headers to the text alone and then draws no text that does not fit inside the
        ' cell's borders and margins (the bold names, the 2nd/3rd header lines): give them that room.
        frm00Main.gridTaisen.AutoResizeColumnHeadersHeight()
        frm00Main.gridTaisen.ColumnHeadersHeight = frm00Main.gridTaisen.ColumnHeadersHeight + 4
        ' The loop runs to R_tousuu so that the blank last row is padded too.
        For q1 = 0 To R_tousuu
            frm00Main.gridTaisen.Rows(q1).Height = frm00Main.gridTaisen.Rows(q1).Height + 4
        Next q1
    End Sub

End Module
