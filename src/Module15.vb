' Builds the analysis tab, which summarizes each entered horse's earlier races for the current
' race. iniBunseki fills two grids with one row per horse and loads the filter combo boxes. It
' then runs both analyses with the first, unrestricted choice of each filter. anaSisuuTekisei
' scans each horse's history and keeps only earlier races that pass the sel* checks for the
' index-tab combos; it accumulates average and best index, last-3F index and finish counts into
' module arrays, which WriteGridBunseki turns into cells. anaTimeTekisei picks nine distances
' around the race distance and, for each one, writes the fastest matching time per horse into one
' column of the second grid.
Option Strict Off
Option Explicit On

Module Module15

    ''' <summary>
    ''' Holds the latest sel* result inside the scan loops; each filter call overwrites it before it
    ''' is tested.
    ''' </summary>
    Dim booRt As Boolean
    ''' <summary>
    ''' Slots 1 to 9 hold the distances of the nine time columns, set by anaTimeTekisei and read for
    ''' both the column headers and selKyoriT; slot 0 is not used.
    ''' </summary>
    Dim anaKyori(9) As Integer

    ''' <summary>
    ''' Per-horse scratch arrays indexed by horse number from 1, with slot 0 unused. In tempAnaSisuu
    ''' and tempAnaSisuu3f the second index 0 holds a running sum that later becomes the average,
    ''' and index 1 holds the count. In tempCyaku, slots 1 to 4 are finish buckets and slot 5 is
    ''' their total.
    ''' </summary>
    Dim tempAnaSisuu(,) As Single
    Dim tempAnaSisuu3f(,) As Single
    Dim tempMaxSisuu() As Single
    Dim tempMaxSisuu3f() As Single
    Dim tempKachi() As Long
    Dim tempRentai() As Long
    Dim tempCyaku(,) As Integer
    Dim tempTime() As Single

    Dim tarNo As Long 'tari Uma no
    ''' <summary>
    ''' tarNo and RirekiNo are module-level and serve as the loop counters of both scan loops; each
    ''' sel* call receives them by value.
    ''' </summary>
    Dim RirekiNo As Long 'Loop Rireki No
    Dim tarPic As Windows.Forms.PictureBox

    ''' <summary>
    ''' 分析タブの初期設定（レース読込ごと）。gridBunseki / gridBunsekiT は i-1 行目が i 番の馬
    ''' （1列目の馬番は Integer：WriteGridBunseki* がこれでソートを戻す）。絞込みコンボには sel* が
    ''' 判定する表記を入れ、各先頭の条件で分析を表示する。
    ''' </summary>
    Sub iniBunseki()
        Dim i As Integer
        Dim grid As DataGridView
        Dim header() As String = {"枠", "馬番", "印", "馬名", "性齢", "騎手", "斤量", "平均指数", "最高指数", "平均上り指数", "最高上り指数", "着度数", "勝率", "複勝率"}

        ' Both grids get exactly R_tousuu rows, so horse i can be addressed directly as row i-1.
        ' gridBunsekiT has the four shared identity columns plus nine time columns, numbered 4 to
        ' 12.
        With frm00Main.gridBunseki
            .AllowUserToAddRows = False
            .Rows.Clear()
            .ColumnCount = 14
            .RowCount = R_tousuu
        End With
        With frm00Main.gridBunsekiT
            .AllowUserToAddRows = False
            .Rows.Clear()
            .ColumnCount = 13
            .RowCount = R_tousuu
        End With

        ' Only the first four headers are shared; the nine distance headers of gridBunsekiT are
        ' set at the end, after anaTimeTekisei has filled anaKyori.
        For i = 0 To 13
            frm00Main.gridBunseki.Columns(i).HeaderText = header(i)
            If i < 4 Then frm00Main.gridBunsekiT.Columns(i).HeaderText = header(i)
        Next

        For i = 1 To R_tousuu
            ' The identity columns go into both grids. The horse number is stored as an Integer,
            ' so a later sort on column 1 is numeric rather than textual.
            For Each grid In New DataGridView() {frm00Main.gridBunseki, frm00Main.gridBunsekiT}
                grid.Item(0, i - 1).Value = U_waku(i, 0)
                grid.Item(1, i - 1).Value = i
                grid.Item(2, i - 1).Value = sirusi(i)
                grid.Item(3, i - 1).Value = U_name(i)
            Next
            frm00Main.gridBunseki.Item(4, i - 1).Value = U_seirei(i)
            frm00Main.gridBunseki.Item(5, i - 1).Value = U_kisyu(i, 0)
            frm00Main.gridBunseki.Item(6, i - 1).Value = U_hutan(i, 0)
        Next

        '絞込み条件（sel* の判定する表記）
        Dim kikan() As String = {"全期間", "3ヶ月以内", "6ヶ月以内", "1年以内", "1.5年以内", "2年以内"}
        ' The current track R_zyo is the second venue choice, and selZyo tests it before its fixed
        ' labels.
        Dim zyo() As String = {"全場", R_zyo, "右回り", "左回り", "大回り", "小回り", "右大回り", "左大回り", "右小回り", "左小回り", "中央のみ"}
        Dim siba() As String = {"芝+D", "芝", "D"}
        Dim baba() As String = {"全馬場", "良", "稍重", "重", "不良", "良+稍重", "重+不良"}
        Dim waku() As String = {"全枠", "内枠", "中枠", "外枠"}
        ' These labels are built from R_kyori and must be formatted exactly like selKyori's Case
        ' labels, because matching is by text. With R_kyori 1800 the list is 全距離, 1800m,
        ' 1700m～1900m, 1600m～2000m, ～1600m, 2000m～, ～1100m, then each 100 m from 1200m to 2900m
        ' except 1800m, then 3000m～.
        Dim kyori As New List(Of String)
        kyori.Add("全距離")
        kyori.Add(Format(R_kyori, "#m"))
        kyori.Add(Format(R_kyori - 100, "#m") & "～" & Format(R_kyori + 100, "#m"))
        kyori.Add(Format(R_kyori - 200, "#m") & "～" & Format(R_kyori + 200, "#m"))
        kyori.Add("～" & Format(R_kyori - 200, "#m"))
        kyori.Add(Format(R_kyori + 200, "#m") & "～")
        kyori.Add("～1100m")
        ' R_kyori is skipped here because the entry added above already stands for exactly that
        ' distance.
        For i = 1200 To 2900 Step 100
            If i <> R_kyori Then kyori.Add(Format(i, "#m"))
        Next
        kyori.Add("3000m～")

        ' Only the index tab has a distance combo; the time tab uses a fixed distance for each
        ' column instead.
        setCmbBunseki(frm00Main.cmbKikan, kikan)
        setCmbBunseki(frm00Main.cmbKikanT, kikan)
        setCmbBunseki(frm00Main.cmbZyo, zyo)
        setCmbBunseki(frm00Main.cmbZyoT, zyo)
        setCmbBunseki(frm00Main.cmbSiba, siba)
        setCmbBunseki(frm00Main.cmbSibaT, siba)
        setCmbBunseki(frm00Main.cmbKyori, kyori.ToArray)
        setCmbBunseki(frm00Main.cmbBaba, baba)
        setCmbBunseki(frm00Main.cmbBabaT, baba)
        setCmbBunseki(frm00Main.cmbWaku, waku)
        setCmbBunseki(frm00Main.cmbWakuT, waku)

        '既定の条件で分析
        Call anaSisuuTekisei()
        ' The combos are filled first because both passes read their Text. anaTimeTekisei must
        ' also run before the header loop below, since it fills anaKyori.
        Call anaTimeTekisei()
        For i = 1 To 9
            frm00Main.gridBunsekiT.Columns(i + 3).HeaderText = Format(anaKyori(i), "#m")
        Next
        frm00Main.gridBunseki.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        frm00Main.gridBunsekiT.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    End Sub

    ''' <summary>
    ''' DropDownList restricts the text to the listed labels, which the sel* functions compare
    ''' literally. Index 0 selects the unrestricted first choice.
    ''' </summary>
    Private Sub setCmbBunseki(ByVal cmb As ComboBox, ByVal labels() As String)
        cmb.DropDownStyle = ComboBoxStyle.DropDownList
        cmb.Items.Clear()
        cmb.Items.AddRange(labels)
        cmb.SelectedIndex = 0
    End Sub

    Sub anaTimeTekisei()

        ' Sized to one slot per horse; each column pass resets every horse's value to the 1000
        ' start anyway.
        ReDim tempTime(R_tousuu)

        Dim i As Integer
        ' Slot 5 is the race distance. The other slots step 100 m up or down after rounding to
        ' hundreds, so 1800 gives 1400 through 2200. Math.Round rounds halves to even: with 1850,
        ' slot 4 computes 17.5, which becomes 18 (1800), and slot 6 computes 19.5, which becomes
        ' 20 (2000).
        For i = 1 To 9
            If i = 5 Then
                anaKyori(i) = R_kyori
            Else
                anaKyori(i) = Math.Round((R_kyori / 100) + (i - 5)) * 100
            End If
        Next

        ' Each pass filters against one distance and fills grid column i+3.
        For i = 1 To 9
            anaTimeTekiseiPart(i)
        Next

    End Sub

    Private Sub anaTimeTekiseiPart(ByVal kyoriNo As Integer)

        ' The error trap is armed only when booKanri is False; otherwise errors propagate to the
        ' caller.
        If booKanri = False Then On Error GoTo journalError
        'global var: anaKyori, 

        '最速一致時計を取得
        'temp()に馬番号毎の、最速指数を代入する
        For tarNo = 1 To R_tousuu
            ' This is the start value for the minimum. A horse with no matching race keeps it, and
            ' WriteGridBunsekiT shows any value of 1000 or more as a blank cell.
            tempTime(tarNo) = 1000.0#
            ' A zero time marks a missing record. Only races dated strictly before R_date count,
            ' which leaves out the race itself.
            For RirekiNo = 1 To lngMaxRireki

                'データがない場合はスキップ
                If U_time(tarNo, RirekiNo) = 0 Or U_date(tarNo, RirekiNo) >= R_date Then
                    GoTo TimeNext
                End If

                '絞込み条件に合わない場合スキップ
                booRt = selKikan(tarNo, RirekiNo, frm00Main.cmbKikanT.Text)
                ' Every filter reads a T-tab combo, and any failure jumps to TimeNext, so a record
                ' is kept only if all six checks pass.
                If booRt = False Then
                    GoTo TimeNext
                End If

                booRt = selSibaDart(tarNo, RirekiNo, frm00Main.cmbSibaT.Text)
                If booRt = False Then
                    GoTo TimeNext
                End If

                ' Distance is an exact match to this column's distance, not a range. The Integer
                ' is passed to the String parameter implicitly under Option Strict Off.
                booRt = selKyoriT(tarNo, RirekiNo, anaKyori(kyoriNo))
                If booRt = False Then
                    GoTo TimeNext
                End If

                booRt = selBaba(tarNo, RirekiNo, frm00Main.cmbBabaT.Text)
                If booRt = False Then
                    GoTo TimeNext
                End If

                booRt = selWaku(tarNo, RirekiNo, frm00Main.cmbWakuT.Text)
                If booRt = False Then
                    GoTo TimeNext
                End If

                booRt = selZyo(tarNo, RirekiNo, frm00Main.cmbZyoT.Text)
                If booRt = False Then
                    GoTo TimeNext
                End If


                '最速一致時計を取得
                'temp()に馬番号毎の、最速指数を代入する
                If tempTime(tarNo) > U_time(tarNo, RirekiNo) Then
                    tempTime(tarNo) = U_time(tarNo, RirekiNo)
                End If

TimeNext:
            Next
        Next

        ' 分析結果をグリッドへ書き込む
        WriteGridBunsekiT(kyoriNo)

        Exit Sub
' After the message the sub returns without writing this distance column.
journalError:
        On Error GoTo 0
        MsgBox("Error-anaMain-01")

    End Sub

    Private Sub WriteGridBunsekiT(ByVal kyoriNo As Integer)

        ' This local counter shadows the module-level tarNo.
        Dim tarNo As Integer ' 馬番号

        'ソートを戻す
        With frm00Main.gridBunsekiT
            ' A user may have sorted the grid by another column. Sorting back by horse number
            ' makes row tarNo-1 belong to horse tarNo again; without it, values would land on the
            ' wrong horses.
            .Sort(.Columns.Item(1), System.ComponentModel.ListSortDirection.Ascending)
        End With

        With frm00Main
            For tarNo = 1 To R_tousuu
                If tempTime(tarNo) >= 1000 Then
                    .gridBunsekiT.Item(kyoriNo + 3, tarNo - 1).Value = ""
                Else
                    .gridBunsekiT.Item(kyoriNo + 3, tarNo - 1).Value = F_time(tempTime(tarNo))
                End If
            Next
        End With

        '色を復旧する
        frm00Main.cmbKikanT.BackColor = System.Drawing.Color.White
        ' The five T-tab filter combos are reset to white each time a distance column is written.
        frm00Main.cmbBabaT.BackColor = System.Drawing.Color.White
        frm00Main.cmbSibaT.BackColor = System.Drawing.Color.White
        frm00Main.cmbWakuT.BackColor = System.Drawing.Color.White
        frm00Main.cmbZyoT.BackColor = System.Drawing.Color.White

    End Sub

    Sub anaSisuuTekisei()
        If booKanri = False Then On Error GoTo journalError

        '最速一致指数を取得
        'temp()に馬番号毎の、最速指数を代入する
        ReDim tempAnaSisuu(R_tousuu, 1)
        ' ReDim clears all sums, counts and finish buckets on every run. Without it, rerunning
        ' with new filters would add onto the previous totals.
        ReDim tempAnaSisuu3f(R_tousuu, 1)
        ReDim tempMaxSisuu(R_tousuu)
        ReDim tempMaxSisuu3f(R_tousuu)
        ReDim tempKachi(R_tousuu)
        ReDim tempRentai(R_tousuu)
        ReDim tempCyaku(R_tousuu, 5)

        For tarNo = 1 To R_tousuu
            ' Any real index replaces the -100 start value. Horses with no matching race are set
            ' to 0 after the loop.
            tempMaxSisuu(tarNo) = -100.0#
            tempMaxSisuu3f(tarNo) = -100.0#
            ' A zero index marks a missing record, and only races dated before R_date are counted.
            For RirekiNo = 1 To lngMaxRireki

                'データがない場合はスキップ
                If U_sisuu(tarNo, RirekiNo) = 0 Or U_date(tarNo, RirekiNo) >= R_date Then
                    GoTo SisuuNext
                End If

                '絞込み条件に合わない場合スキップ
                booRt = selKikan(tarNo, RirekiNo, frm00Main.cmbKikan.Text)
                If booRt = False Then
                    GoTo SisuuNext
                End If

                booRt = selSibaDart(tarNo, RirekiNo, frm00Main.cmbSiba.Text)
                If booRt = False Then
                    GoTo SisuuNext
                End If

                ' The index tab filters distance by the combo label, which allows ranges, unlike
                ' the exact match used by the time tab.
                booRt = selKyori(tarNo, RirekiNo, frm00Main.cmbKyori.Text)
                If booRt = False Then
                    GoTo SisuuNext
                End If

                booRt = selBaba(tarNo, RirekiNo, frm00Main.cmbBaba.Text)
                If booRt = False Then
                    GoTo SisuuNext
                End If

                booRt = selWaku(tarNo, RirekiNo, frm00Main.cmbWaku.Text)
                If booRt = False Then
                    GoTo SisuuNext
                End If

                booRt = selZyo(tarNo, RirekiNo, frm00Main.cmbZyo.Text)
                If booRt = False Then
                    GoTo SisuuNext
                End If


                '平均指数を計算
                tempAnaSisuu(tarNo, 0) = tempAnaSisuu(tarNo, 0) + U_sisuu(tarNo, RirekiNo)
                ' Each passing race adds its index to slot 0 and one to the count in slot 1; the
                ' division happens after the loop.
                tempAnaSisuu(tarNo, 1) = tempAnaSisuu(tarNo, 1) + 1.0#

                'ADD 3FMS 012209
                If U_sisuu3f(tarNo, RirekiNo) <> 0 Then
                    ' The last-3F average counts only races with a nonzero value, so its count can
                    ' be smaller than the index count.
                    tempAnaSisuu3f(tarNo, 0) = tempAnaSisuu3f(tarNo, 0) + U_sisuu3f(tarNo, RirekiNo)
                    tempAnaSisuu3f(tarNo, 1) = tempAnaSisuu3f(tarNo, 1) + 1.0#
                End If

                '最大となったレースを見つける
                If U_sisuu(tarNo, RirekiNo) > tempMaxSisuu(tarNo) Then
                    tempMaxSisuu(tarNo) = U_sisuu(tarNo, RirekiNo)
                End If

                'ADD 3FMS 012209
                If U_sisuu3f(tarNo, RirekiNo) > tempMaxSisuu3f(tarNo) Then
                    ' The maximum has no nonzero check, so a zero last-3F index still replaces the
                    ' -100 start value.
                    tempMaxSisuu3f(tarNo) = U_sisuu3f(tarNo, RirekiNo)
                End If

                '勝率を計算
                If U_cyaku(tarNo, RirekiNo) = 1 Then
                    tempKachi(tarNo) = tempKachi(tarNo) + 1
                End If

                '連対率を計算
                If U_cyaku(tarNo, RirekiNo) <= 3 And U_cyaku(tarNo, RirekiNo) <> 0 Then
                    tempRentai(tarNo) = tempRentai(tarNo) + 1
                End If


                'SINGLE
                '着度数の計算
                Select Case U_cyaku(tarNo, RirekiNo)
                    ' Finishes of 1, 2 and 3, and finishes of 4 or worse, go to buckets 1 to 4. A
                    ' finish of 0 or below is not counted here, although that race's index still
                    ' counts toward the averages.
                    Case 1
                        tempCyaku(tarNo, 1) = tempCyaku(tarNo, 1) + 1
                    Case 2
                        tempCyaku(tarNo, 2) = tempCyaku(tarNo, 2) + 1
                    Case 3
                        tempCyaku(tarNo, 3) = tempCyaku(tarNo, 3) + 1
                    Case Is >= 4
                        tempCyaku(tarNo, 4) = tempCyaku(tarNo, 4) + 1
                End Select

SisuuNext:
            Next

            ' For example, indices 80, 90 and 70 give a sum of 240 and a count of 3, so the
            ' average is 80. With no matches, both the average and the maximum become 0, so -100
            ' is never shown.
            If tempAnaSisuu(tarNo, 1) > 0 Then
                tempAnaSisuu(tarNo, 0) = tempAnaSisuu(tarNo, 0) / tempAnaSisuu(tarNo, 1)
            Else
                tempAnaSisuu(tarNo, 0) = 0.0#
                tempMaxSisuu(tarNo) = 0.0#
            End If

            'ADD 3FMS 012209
            If tempAnaSisuu3f(tarNo, 1) > 0 Then
                tempAnaSisuu3f(tarNo, 0) = tempAnaSisuu3f(tarNo, 0) / tempAnaSisuu3f(tarNo, 1)
            Else
                tempAnaSisuu3f(tarNo, 0) = 0.0#
                tempMaxSisuu3f(tarNo) = 0.0#
            End If

        Next

        ' 分析結果をグリッドへ書き込む
        WriteGridBunseki()

        Exit Sub
' After the message the sub returns, and the grid keeps its previous values.
journalError:
        On Error GoTo 0
        MsgBox("Error-anaMain-01")

    End Sub

    Private Sub WriteGridBunseki()
        Dim tarNo As Integer 'Tari Uma No.
        Dim cyakuNo As Integer 'carren no

        'ソートを戻す
        With frm00Main.gridBunseki
            .Sort(.Columns.Item(1), System.ComponentModel.ListSortDirection.Ascending)
        End With


        With frm00Main
            For tarNo = 1 To R_tousuu
                ' Rounded to whole numbers with Math.Round's default half-to-even rule, so 72.5
                ' becomes 72.
                .gridBunseki.Item(7, tarNo - 1).Value = Math.Round(tempAnaSisuu(tarNo, 0), 0)
                .gridBunseki.Item(8, tarNo - 1).Value = Math.Round(tempMaxSisuu(tarNo), 0)
                .gridBunseki.Item(9, tarNo - 1).Value = Math.Round(tempAnaSisuu3f(tarNo, 0), 0)
                .gridBunseki.Item(10, tarNo - 1).Value = Math.Round(tempMaxSisuu3f(tarNo), 0)

                'Single
                .gridBunseki.Item(11, tarNo - 1).Value = _
                     tempCyaku(tarNo, 1) & "-" & _
                     tempCyaku(tarNo, 2) & "-" & _
                     tempCyaku(tarNo, 3) & "-" & _
                     tempCyaku(tarNo, 4)

                ' Slot 5 is summed in place from the zero left by ReDim. Calling this twice
                ' without a fresh anaSisuuTekisei would double the total.
                For cyakuNo = 1 To 4
                    tempCyaku(tarNo, 5) = tempCyaku(tarNo, 5) + tempCyaku(tarNo, cyakuNo)
                Next

                ' With no counted finishes, both rate cells are left blank instead of dividing
                ' by zero.
                If tempCyaku(tarNo, 5) > 0 Then
                    'Single
                    .gridBunseki.Item(12, tarNo - 1).Value = _
                    Format(tempCyaku(tarNo, 1) / tempCyaku(tarNo, 5), "#0%")

                    ' The win rate uses bucket 1 and the top-three rate uses buckets 1 to 3, both
                    ' over the total. A record of 1-1-0-2 has a total of 4, giving 25% and 50%.
                    .gridBunseki.Item(13, tarNo - 1).Value = _
                    Format((tempCyaku(tarNo, 1) + tempCyaku(tarNo, 2) + tempCyaku(tarNo, 3)) / tempCyaku(tarNo, 5), "#0%")
                Else
                    .gridBunseki.Item(12, tarNo - 1).Value = ""
                    .gridBunseki.Item(13, tarNo - 1).Value = ""
                End If
            Next
        End With


        '色を復旧する
        frm00Main.cmbKikan.BackColor = System.Drawing.Color.White
        ' The six index-tab filter combos are reset to white after the grid has been refilled.
        frm00Main.cmbBaba.BackColor = System.Drawing.Color.White
        frm00Main.cmbKyori.BackColor = System.Drawing.Color.White
        frm00Main.cmbSiba.BackColor = System.Drawing.Color.White
        frm00Main.cmbWaku.BackColor = System.Drawing.Color.White
        frm00Main.cmbZyo.BackColor = System.Drawing.Color.White

    End Sub

    ''' <summary>
    ''' Frames 1 to 3 count as inner, 4 to 6 as middle, and 7 and 8 as outer. Any other frame number
    ''' passes only 全枠. An unlisted label falls through to Exit Function and returns False, as does
    ''' the path through the error message.
    ''' </summary>
    Function selWaku(ByVal tarNo As Long, ByVal RirekiNo As Long, ByVal tarWord As String) As Boolean
        If booKanri = False Then On Error GoTo journalError

        Select Case tarWord
            Case "全枠"
                Return True
            Case "内枠"
                Select Case U_waku(tarNo, RirekiNo)
                    Case 1, 2, 3
                        Return True
                    Case Else
                        Return False
                End Select
            Case "中枠"
                Select Case U_waku(tarNo, RirekiNo)
                    Case 4, 5, 6
                        Return True
                    Case Else
                        Return False
                End Select
            Case "外枠"
                Select Case U_waku(tarNo, RirekiNo)
                    Case 7, 8
                        Return True
                    Case Else
                        Return False
                End Select
        End Select

        Exit Function
journalError:
        On Error GoTo 0
        MsgBox("Error-anaFunction-02")
    End Function

    ''' <summary>
    ''' Going codes 1 to 4 are compared directly, and the two combined labels accept either of their
    ''' two codes. An unlisted label returns False.
    ''' </summary>
    Private Function selBaba(ByVal tarNo As Long, ByVal RirekiNo As Long, ByVal tarWord As String) As Boolean
        If booKanri = False Then On Error GoTo journalError

        Select Case tarWord
            Case "全馬場"
                Return True
            Case "良"
                If U_baba(tarNo, RirekiNo) = 1 Then Return True
                Return False
            Case "稍重"
                If U_baba(tarNo, RirekiNo) = 2 Then Return True
                Return False
            Case "重"
                If U_baba(tarNo, RirekiNo) = 3 Then Return True
                Return False
            Case "不良"
                If U_baba(tarNo, RirekiNo) = 4 Then Return True
                Return False
            Case "良+稍重"
                If U_baba(tarNo, RirekiNo) = 1 Or U_baba(tarNo, RirekiNo) = 2 Then Return True
                Return False
            Case "重+不良"
                If U_baba(tarNo, RirekiNo) = 3 Or U_baba(tarNo, RirekiNo) = 4 Then Return True
                Return False
        End Select

        Exit Function
journalError:
        On Error GoTo 0
        MsgBox("Error-anaFunction-03")
    End Function

    ''' <summary>
    ''' Removes the m and converts the remaining text to a number. The record passes only if its
    ''' distance equals that number exactly, e.g. "1800" or "1800m" matches only 1800.
    ''' </summary>
    Private Function selKyoriT(ByVal tarNo As Long, ByVal RirekiNo As Long, ByVal tarWord As String) As Boolean
        If booKanri = False Then On Error GoTo journalError

        Dim tarNum As Integer
        tarNum = Replace(tarWord, "m", "")

        If U_kyori(tarNo, RirekiNo) = tarNum Then Return True
        Return False
journalError:
        On Error GoTo 0
        MsgBox("Error-anaFunction-04")
    End Function

    ''' <summary>
    ''' The labels built from R_kyori and the fixed labels are tried first. Only text that matches
    ''' none of them reaches the single-distance parsing below.
    ''' </summary>
    Private Function selKyori(ByVal tarNo As Long, ByVal RirekiNo As Long, ByVal tarWord As String) As Boolean
        If booKanri = False Then On Error GoTo journalError

        Dim tarNum As Long

        Select Case tarWord
            Case "全距離"
                Return True
            Case Format(R_kyori, "#m")
                If U_kyori(tarNo, RirekiNo) = R_kyori Then Return True
                Return False
            Case Format(R_kyori - 100, "#m") & "～" & _
                    Format(R_kyori + 100, "#m")
                If U_kyori(tarNo, RirekiNo) >= (R_kyori - 100) And _
                        U_kyori(tarNo, RirekiNo) <= (R_kyori + 100) Then Return True
                Return False
            Case Format(R_kyori - 200, "#m") & "～" & _
                    Format(R_kyori + 200, "#m")
                If U_kyori(tarNo, RirekiNo) >= (R_kyori - 200) And _
                        U_kyori(tarNo, RirekiNo) <= (R_kyori + 200) Then Return True
                Return False
            ' Both open-ended labels exclude their bound: for 1800, ～1600m passes distances under
            ' 1600 and 2000m～ passes distances over 2000.
            Case "～" & Format(R_kyori - 200, "#m")
                If U_kyori(tarNo, RirekiNo) < (R_kyori - 200) Then Return True
                Return False
            Case Format(R_kyori + 200, "#m") & "～"
                If U_kyori(tarNo, RirekiNo) > (R_kyori + 200) Then Return True
                Return False
            Case "～1100m"
                ' The bound is 1200, so distances from 1100 to 1199 also pass.
                If U_kyori(tarNo, RirekiNo) < 1200 Then Return True
                Return False
            Case "3000m～"
                If U_kyori(tarNo, RirekiNo) >= 3000 Then Return True
                Return False
        End Select

        ' Reads the text before the first m as a number and accepts a 100 m band starting there.
        ' For example, "1400m" passes 1400 through 1499.
        tarNum = Mid(tarWord, 1, (InStr(1, tarWord, "m") - 1))
        If U_kyori(tarNo, RirekiNo) >= tarNum And _
                U_kyori(tarNo, RirekiNo) < (tarNum + 100) Then Return True
        Return False

journalError:
        On Error GoTo 0
        MsgBox("Error-anaFunction-04")
    End Function

    ''' <summary>
    ''' A U_siba value of 1 is turf and 0 is dirt. Any other value passes only 芝+D, and an unlisted
    ''' label returns False.
    ''' </summary>
    Private Function selSibaDart(ByVal tarNo As Long, ByVal RirekiNo As Long, ByVal tarWord As String) As Boolean
        If booKanri = False Then On Error GoTo journalError
        Select Case tarWord
            Case "芝+D"
                Return True
            Case "芝"
                If U_siba(tarNo, RirekiNo) = 1 Then Return True
                Return False
            Case "D"
                If U_siba(tarNo, RirekiNo) = 0 Then Return True
                Return False
        End Select

        Exit Function
journalError:
        On Error GoTo 0
        MsgBox("Error-anaFunction-05")
    End Function

    ''' <summary>
    ''' Compares the number of days from the past race to R_date against strict limits of 90, 180,
    ''' 366, 550 and 732 days. A race 100 days earlier fails 3ヶ月以内 but passes 6ヶ月以内.
    ''' </summary>
    Private Function selKikan(ByVal tarNo As Long, ByVal RirekiNo As Long, ByVal tarWord As String) As Boolean
        If booKanri = False Then On Error GoTo journalError
        Dim intDateDiff As Integer

        intDateDiff = DateDiff(DateInterval.Day, U_date(tarNo, RirekiNo), R_date)

        Select Case tarWord
            Case "全期間"
                Return True
            Case "3ヶ月以内"
                If DateDiff(DateInterval.Day, U_date(tarNo, RirekiNo), R_date) < 90 Then Return True
                Return False
            Case "6ヶ月以内"
                If DateDiff(DateInterval.Day, U_date(tarNo, RirekiNo), R_date) < 180 Then Return True
                Return False
            Case "1年以内"
                If DateDiff(DateInterval.Day, U_date(tarNo, RirekiNo), R_date) < 366 Then Return True
                Return False
            Case "1.5年以内"
                If DateDiff(DateInterval.Day, U_date(tarNo, RirekiNo), R_date) < 550 Then Return True
                Return False
            Case "2年以内"
                If DateDiff(DateInterval.Day, U_date(tarNo, RirekiNo), R_date) < 732 Then Return True
                Return False
        End Select

        Exit Function
journalError:
        On Error GoTo 0
        MsgBox("Error-anaFunction-06")
    End Function

    Private Function selZyo(ByVal tarNo As Long, ByVal RirekiNo As Long, ByVal tarWord As String) As Boolean
        If booKanri = False Then On Error GoTo journalError

        Select Case tarWord
            Case "全場"
                Return True
            ' The current track label is tested before the fixed labels and requires the same
            ' venue name.
            Case R_zyo
                Select Case U_zyo(tarNo, RirekiNo)
                    Case R_zyo
                        Return True
                End Select
                Return False
            Case "右回り"
                ' Right-handed is defined as not being in the left-handed list, so any venue
                ' missing from that list counts as right-handed.
                Select Case U_zyo(tarNo, RirekiNo)
                    Case "Ｊ新潟", "Ｊ東京", "Ｊ中京", "盛岡", "浦和", "船橋", "川崎"
                        Return False
                    Case Else
                        Return True
                End Select
            Case "左回り"
                Select Case U_zyo(tarNo, RirekiNo)
                    Case "Ｊ新潟", "Ｊ東京", "Ｊ中京", "盛岡", "浦和", "船橋", "川崎"
                        Return True
                    Case Else
                        Return False
                End Select
            Case "大回り"
                Select Case U_zyo(tarNo, RirekiNo)
                    Case "Ｊ新潟", "Ｊ東京", "Ｊ京都", "Ｊ阪神"
                        Return True
                    Case Else
                        Return False
                End Select
            Case "小回り"
                Select Case U_zyo(tarNo, RirekiNo)
                    Case "Ｊ新潟", "Ｊ東京", "Ｊ京都", "Ｊ阪神"
                        Return False
                    Case Else
                        Return True
                End Select
            Case "右大回り"
                Select Case U_zyo(tarNo, RirekiNo)
                    Case "Ｊ京都", "Ｊ阪神"
                        Return True
                    Case Else
                        Return False
                End Select
            Case "左大回り"
                Select Case U_zyo(tarNo, RirekiNo)
                    Case "Ｊ新潟", "Ｊ東京"
                        Return True
                    Case Else
                        Return False
                End Select
            Case "右小回り"
                Select Case U_zyo(tarNo, RirekiNo)
                    ' Excludes the left-handed list and the two right-hand large venues, so any
                    ' venue in neither group passes.
                    Case "Ｊ新潟", "Ｊ東京", "Ｊ中京", "盛岡", "浦和", "船橋", "川崎", "Ｊ京都", "Ｊ阪神"
                        Return False
                    Case Else
                        Return True
                End Select
            Case "左小回り"
                Select Case U_zyo(tarNo, RirekiNo)
                    ' This is the left-handed list minus Ｊ新潟 and Ｊ東京, which count as large.
                    Case "Ｊ中京", "盛岡", "浦和", "船橋", "川崎"
                        Return True
                    Case Else
                        Return False
                End Select
            Case "中央のみ"
                ' Tests only whether the first character is the full-width Ｊ.
                If Mid(U_zyo(tarNo, RirekiNo), 1, 1) = "Ｊ" Then Return True
                Return False
            Case Else
                ' Any other label is compared with the venue name as an exact text match.
                Select Case U_zyo(tarNo, RirekiNo)
                    Case tarWord
                        Return True
                    Case Else
                        Return False
                End Select
        End Select
        Exit Function

journalError:
        On Error GoTo 0
        MsgBox("Error-anaFunction-01")
    End Function


End Module
