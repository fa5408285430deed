' Renders the current race's runner card in two forms from shared arrays indexed by runner number
' 1..R_tousuu. drawPrintBacyu fills the DataGridView gridPrintBacyu with up to ten past races per
' runner. drawPrintBacyuPicture paints a bitmap with five past races into Picture3. Both read the
' same per-runner values (gate, mark, name, jockey, weights, indices) and the same per-history
' arrays, whose entry index starts at 1, and both leave out history entries dated on or after
' R_date. Neither method calls the other or reads its output, and each rebuilds its target from
' scratch.
Option Strict Off
Option Explicit On
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D


Module Module9

    ''' <summary>
    ''' The module-level i and gyo are shadowed by locals of the same names in both shown methods,
    ''' so the loops below never touch these fields.
    ''' </summary>
    Dim zoom As Single
    Dim gyo As Integer
    Dim gyo02 As Integer
    Dim i As Integer

    ''' <summary>
    ''' Builds a 3000-px-wide bitmap with a title line, one row of height H_haba per runner and a
    ''' footnote, then hands it to Picture3. Each row has fixed x widths: gate 30, number 60, mark
    ''' 50, name 300, jockey 130 and indices 130, followed by five history cells of C_kol each. The
    ''' table therefore ends at 700 + 5 × 440 = 2900 px.
    ''' </summary>
    Sub drawPrintBacyuPicture()

        Dim tate As Single
        Dim H_haba As Single
        Dim yoko As Single
        Dim moji As Single

        Dim f_Ichimoji As Font
        Dim f_Ninimoji As Font

        Dim GR As Graphics
        Dim bmpObj As Bitmap

        Dim i As Integer
        Dim gyo As Integer
        Dim sk As Integer
        Dim C_kol As Single
        Dim ZAWETU As Pen
        Dim buff As String
        Dim mzs(3) As String

        ' yoko is the top band kept for the title, and every row's y position is offset by it.
        C_kol = 440
        yoko = 30

        ' The width is forced before any sizing, so H_haba and the height below always derive from
        ' 3000: H_haba = (2100 − 30) / 16 = 129.375.
        frm00Main.Picture3.Width = 3000

        ' ＝（表示幅 - 左基軸）/項目数

        H_haba = (frm00Main.Picture3.Width * 0.7 - yoko) / 16

        ' Up to 16 runners fit in the base height of 2150. Each extra runner adds one row height,
        ' so 18 runners give 2150 + 2 × 129.375 = 2408.75.
        If R_tousuu < 17 Then
            frm00Main.Picture3.Height = frm00Main.Picture3.Width * 0.7 + 50
        Else
            frm00Main.Picture3.Height = frm00Main.Picture3.Width * 0.7 + 50 + (R_tousuu - 16) * H_haba
        End If

        bmpObj = New Bitmap(frm00Main.Picture3.Width, frm00Main.Picture3.Height)

        GR = Graphics.FromImage(bmpObj)

        GR.Clear(Color.White)

        ZAWETU = New Pen(Color.Black, 1)
        f_Ichimoji = New Font("MS UI Gothic", 24)
        f_Ninimoji = New Font("MS UI Gothic", 24, FontStyle.Bold)
        ZAWETU.DashStyle = Drawing2D.DashStyle.Solid


        buff = frm00Main.Label1.Text
        ' Line breaks from the label are stripped so the title renders as a single line in the top
        ' band.
        buff = buff.Replace(vbCr, "").Replace(vbLf, "")
        GR.DrawString(buff, f_Ichimoji, Brushes.Black, 1, 0)

        For i = 1 To R_tousuu

            moji = 0
            ' tate is the top of row i, so row 1 starts at 30 and row 2 at 159.375.
            tate = H_haba * (i - 1) + yoko


            ' These gate fill colors match the grid's gate column. Text is black except on the
            ' black fill of gate 2.
            Select Case U_waku(i, 0)
                Case 1
                    GR.FillRectangle(Brushes.White, moji, tate, 30, H_haba)
                    GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)
                Case 2
                    GR.FillRectangle(Brushes.Black, moji, tate, 30, H_haba)
                    GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.White, moji + 1, tate + H_haba / 2 - 10)
                Case 3
                    GR.FillRectangle(Brushes.Red, moji, tate, 30, H_haba)
                    GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)
                Case 4
                    GR.FillRectangle(Brushes.LightBlue, moji, tate, 30, H_haba)
                    GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)
                Case 5
                    GR.FillRectangle(Brushes.LightYellow, moji, tate, 30, H_haba)
                    GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)
                Case 6
                    GR.FillRectangle(Brushes.LightGreen, moji, tate, 30, H_haba)
                    GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)
                Case 7
                    GR.FillRectangle(Brushes.Orange, moji, tate, 30, H_haba)
                    GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)
                Case 8
                    GR.FillRectangle(Brushes.Pink, moji, tate, 30, H_haba)
                    GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)
            End Select
            GR.DrawRectangle(ZAWETU, moji, tate, 30, H_haba)
            ' A gate value outside 1–8 gets no fill, but it is still printed inside the border
            ' drawn just above.
            If U_waku(i, 0) < 1 Or U_waku(i, 0) > 8 Then GR.DrawString(U_waku(i, 0), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)

            moji = moji + 30
            GR.DrawRectangle(ZAWETU, moji, tate, 60, H_haba)
            GR.DrawString(i, f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)

            moji = moji + 60
            GR.DrawRectangle(ZAWETU, moji, tate, 50, H_haba)
            GR.DrawString(sirusi(i), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)

            moji = moji + 50
            GR.DrawRectangle(ZAWETU, moji, tate, 300, H_haba)
            GR.DrawString(U_name(i), f_Ichimoji, Brushes.Black, moji + 1, tate + H_haba / 2 - 10)

            moji = moji + 300
            ' A body weight of 0 prints as blank rather than "0".
            If U_taizyu(i, 0) = 0 Then
                mzs(1) = ""
            Else
                mzs(1) = CStr(U_taizyu(i, 0))
            End If
            ' The cell holds four lines: jockey, carried weight to one decimal (56 becomes
            ' "56.0"), body weight and U_seirei. It is the same text the grid puts in column 5.
            buff = U_kisyu(i, 0) & vbCrLf & " " & Format(U_hutan(i, 0), "00.0") & vbCrLf & " " & mzs(1) & vbCrLf & U_seirei(i)
            GR.DrawRectangle(ZAWETU, moji, tate, 130, H_haba)
            GR.DrawString(buff, f_Ichimoji, Brushes.Black, moji + 1, tate + 1)

            moji = moji + 130
            ' With "###", a zero value formats as an empty string, so a missing index leaves only
            ' its label. The grid holds this text in column 4, before the jockey column, while the
            ' picture draws it after the jockey cell.
            buff = "予想" & Format(anaSisuu(i), "###") & vbCrLf & vbCrLf & "平均" & Format(spAve(i, 0), "###") & vbCrLf & "最高" & Format(spMax(i, 0), "###")
            GR.DrawRectangle(ZAWETU, moji, tate, 130, H_haba)
            GR.DrawString(buff, f_Ichimoji, Brushes.Black, moji + 1, tate + 1)

            moji = moji + 130

            ' Entries dated on or after R_date are passed over, as the grid passes them over: cell gyo
            ' shows entry gyo + sk.
            sk = 0
            ' Stopping at lngMaxRireki − 5 keeps gyo + sk, which is at most sk + 5, within
            ' lngMaxRireki. For example, if entries 1 and 2 are dated on or after R_date and entry
            ' 3 is earlier, sk = 2 and the cells show entries 3–7. Only a leading run is skipped,
            ' whereas the grid tests each entry's date on its own.
            Do While sk < lngMaxRireki - 5 AndAlso U_date(i, sk + 1) >= R_date
                sk = sk + 1
            Loop
            ' Each history cell is C_kol wide. The index is drawn at the cell's left edge and the
            ' race details start 95 px into it.
            For gyo = 1 To 5

                ' The highlight is filled before any text or border, so both draw over it. The
                ' footnote at the bottom explains this fill.
                If U_sisuu(i, gyo + sk) <> 0 And U_sisuu(i, gyo + sk) > baseSisuu Then
                    GR.FillRectangle(Brushes.Cornsilk, moji + C_kol * (gyo - 1), tate, C_kol, H_haba)
                End If

                If U_sisuu(i, gyo + sk) <> 0 Then
                    ' An entry whose index is 0 leaves the whole index text blank.
                    buff = Format(U_sisuu(i, gyo + sk), "##0") & vbCrLf & vbCrLf & "上り" & vbCrLf & Format(U_sisuu3f(i, gyo + sk), "##0")
                Else
                    buff = ""
                End If

                GR.DrawString(buff, f_Ichimoji, Brushes.Black, moji + 1 + C_kol * (gyo - 1), tate + 1)

                ' A time of 0 shows "-"; any other value is formatted by F_time.
                If U_time(i, gyo + sk) = 0 Then
                    mzs(1) = "-"
                Else
                    mzs(1) = F_time(U_time(i, gyo + sk))
                End If

                ' Up to four corner positions are joined with "-", stopping at the first one that
                ' is not positive. For example, 3, 3, 0, 5 gives "3-3".
                If U_tuka(i, 1, gyo + sk) > 0 Then
                    mzs(2) = CStr(U_tuka(i, 1, gyo + sk))
                    If U_tuka(i, 2, gyo + sk) > 0 Then
                        mzs(2) = mzs(2) & "-" & CStr(U_tuka(i, 2, gyo + sk))
                        If U_tuka(i, 3, gyo + sk) > 0 Then
                            mzs(2) = mzs(2) & "-" & CStr(U_tuka(i, 3, gyo + sk))
                            If U_tuka(i, 4, gyo + sk) > 0 Then
                                mzs(2) = mzs(2) & "-" & CStr(U_tuka(i, 4, gyo + sk))
                            End If
                        End If
                    End If
                Else
                    mzs(2) = ""
                End If

                ' Surface code 1 prints as "芝". Every other code prints as "D", where the grid
                ' uses "ダ".
                If U_siba(i, gyo + sk) = 1 Then
                    mzs(3) = "芝"
                Else
                    mzs(3) = "D"
                End If
                ' Going codes 1–4 as in the grid; any other code prints nothing.
                mzs(0) = Choose(U_baba(i, gyo + sk), "良", "稍", "重", "不")
                ' An entry with an empty U_zyo prints no details, yet its index text above is
                ' still drawn. The jockey is cut to the first three characters here, while the
                ' grid shows the full name.
                If U_zyo(i, gyo + sk) <> "" Then
                    buff = U_zyo(i, gyo + sk) & " " & Format(U_date(i, gyo + sk), "MM/dd") & " " & mzs(0) & " " & _
                            mzs(3) & U_kyori(i, gyo + sk) & vbCrLf & Left(U_rname(i, gyo + sk), 10) & vbCrLf & _
                            U_cyaku(i, gyo + sk) & "/" & U_tousuu(i, gyo + sk) & " " & U_ninki(i, gyo + sk) & "人 " & _
                             Mid(U_kisyu(i, gyo + sk), 1, 3) & " " & Format(U_hutan(i, gyo + sk), "00.0") & vbCrLf & _
                             mzs(1) & "(" & U_cyakusa(i, gyo + sk) & ")  " & mzs(2)
                Else
                    buff = ""
                End If
                GR.DrawString(buff, f_Ichimoji, Brushes.Black, moji + 95 + C_kol * (gyo - 1), tate + 1)
                GR.DrawRectangle(ZAWETU, moji + C_kol * (gyo - 1), tate, C_kol, H_haba)

                ' A 1st or 2nd place is redrawn in bold red or green two line breaks down. This
                ' lands on the finish/field-size line of the text just drawn and overlays it.
                If U_cyaku(i, gyo + sk) = 1 Then
                    buff = vbCrLf & vbCrLf & U_cyaku(i, gyo + sk) & "/" & U_tousuu(i, gyo + sk)
                    GR.DrawString(buff, f_Ninimoji, Brushes.Red, moji + 95 + C_kol * (gyo - 1), tate + 1)
                End If

                If U_cyaku(i, gyo + sk) = 2 Then
                    buff = vbCrLf & vbCrLf & U_cyaku(i, gyo + sk) & "/" & U_tousuu(i, gyo + sk)
                    GR.DrawString(buff, f_Ninimoji, Brushes.Green, moji + 95 + C_kol * (gyo - 1), tate + 1)
                End If

            Next

        Next i
        ' The note sits 10 px below the last runner row. The bitmap height leaves 50 px of slack
        ' for it.
        tate = H_haba * R_tousuu + yoko + 10
        buff = "※出走履歴の塗りつぶしは連対目安指数を上回っている。"
        GR.DrawString(buff, f_Ichimoji, Brushes.Black, 10, tate + 1)
        ' The bitmap itself is not disposed, because Picture3 goes on using it as its image.
        GR.Dispose() : ZAWETU.Dispose() : f_Ichimoji.Dispose() : f_Ninimoji.Dispose()
        frm00Main.Picture3.Image = bmpObj
    End Sub

    ''' <summary>
    ''' Fills gridPrintBacyu, with row i − 1 holding runner i. The first six columns hold per-runner
    ''' values, followed by ten pairs of index and race details. History entries are scanned from
    ''' index 1 upward, and only those dated before R_date take a slot, filled left to right.
    ''' </summary>
    Sub drawPrintBacyu()

        Dim i As Integer
        Dim gyo As Integer
        Dim buff As String
        Dim cym As Integer
        Dim mzs(3) As String

        'マス目設定
        With frm00Main.gridPrintBacyu
            .AllowUserToAddRows = False
            ' 26 = 6 fixed columns + 10 × 2 history columns. The pair loops below address columns
            ' 6 + (n − 1) × 2 and 7 + (n − 1) × 2, and the largest of these is 25.
            .ColumnCount = 26
            .RowCount = R_tousuu
            ' Column styles outrank the grid's DefaultCellStyle, so these columns keep wrapping
            ' even after the grid default is set back to False below.
            For i = 0 To .ColumnCount - 1
                .Columns(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True
            Next

            'セルの設定
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False

            ' Selection colors equal the normal colors, so a selected cell looks unselected.
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black

            ' フォントの設定
            .DefaultCellStyle.Font = New Font("MSゴシック", 8)

            '折り返しは、戻す
            .DefaultCellStyle.WrapMode = DataGridViewTriState.False
        End With

        For i = 1 To R_tousuu

            frm00Main.gridPrintBacyu.Item(0, i - 1).Value = U_waku(i, 0)
            frm00Main.gridPrintBacyu.Item(0, i - 1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' The colors of the grid's last race are cleared first; gate 1 keeps the default colors.
            frm00Main.gridPrintBacyu.Item(0, i - 1).Style.BackColor = Color.Empty
            frm00Main.gridPrintBacyu.Item(0, i - 1).Style.ForeColor = Color.Empty

            Select Case U_waku(i, 0)
                Case 1
                Case 2
                    frm00Main.gridPrintBacyu.Item(0, i - 1).Style.BackColor = Color.Black
                    frm00Main.gridPrintBacyu.Item(0, i - 1).Style.ForeColor = Color.White
                Case 3
                    frm00Main.gridPrintBacyu.Item(0, i - 1).Style.BackColor = Color.Red
                Case 4
                    frm00Main.gridPrintBacyu.Item(0, i - 1).Style.BackColor = Color.LightBlue
                Case 5
                    frm00Main.gridPrintBacyu.Item(0, i - 1).Style.BackColor = Color.LightYellow
                Case 6
                    frm00Main.gridPrintBacyu.Item(0, i - 1).Style.BackColor = Color.LightGreen
                Case 7
                    frm00Main.gridPrintBacyu.Item(0, i - 1).Style.BackColor = Color.Orange
                Case 8
                    frm00Main.gridPrintBacyu.Item(0, i - 1).Style.BackColor = Color.Pink
            End Select

            frm00Main.gridPrintBacyu.Item(1, i - 1).Value = i
            frm00Main.gridPrintBacyu.Item(1, i - 1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            frm00Main.gridPrintBacyu.Item(2, i - 1).Value = sirusi(i)
            ' The cells in columns 2 and 3 get their own fonts and have wrapping turned off, which
            ' overrides the column setting.
            frm00Main.gridPrintBacyu.Item(2, i - 1).Style.Font = New Font("MSゴシック", 11)
            frm00Main.gridPrintBacyu.Item(2, i - 1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            frm00Main.gridPrintBacyu.Item(2, i - 1).Style.WrapMode = DataGridViewTriState.False

            '馬名
            frm00Main.gridPrintBacyu.Item(3, i - 1).Value = U_name(i) & vbCrLf
            frm00Main.gridPrintBacyu.Item(3, i - 1).Style.Font = New Font("MSゴシック", 8, FontStyle.Bold)
            frm00Main.gridPrintBacyu.Item(3, i - 1).Style.WrapMode = DataGridViewTriState.False

            If U_taizyu(i, 0) = 0 Then
                mzs(1) = ""
            Else
                mzs(1) = CStr(U_taizyu(i, 0))
            End If

            ' 騎手重量
            frm00Main.gridPrintBacyu.Item(5, i - 1).Value = U_kisyu(i, 0) & vbCrLf & " " & Format(U_hutan(i, 0), "00.0") & vbCrLf & " " & mzs(1) & vbCrLf & U_seirei(i)

            '予想指数　平均　最高
            frm00Main.gridPrintBacyu.Item(4, i - 1).Value = "予想" & Format(anaSisuu(i), "###") & vbCrLf & vbCrLf & "平均" & Format(spAve(i, 0), "###") & vbCrLf & "最高" & Format(spMax(i, 0), "###")

            ' cym counts the history slots filled so far for this runner, and it also picks the
            ' column pair.
            cym = 0

            ' All ten pairs are blanked first because the grid keeps values from the previous
            ' fill. Without this, a runner with fewer past races would show stale cells.
            For gyo = 1 To 10
                frm00Main.gridPrintBacyu.Item(6 + (gyo - 1) * 2, i - 1).Value = ""
                frm00Main.gridPrintBacyu.Item(7 + (gyo - 1) * 2, i - 1).Value = ""
            Next

            ' The scan covers at most 100 entries and stops once ten have been placed. For
            ' example, if entries 1–2 are on or after R_date, entries 3–12 fill slots 1–10.
            For gyo = 1 To 100
                If cym >= 10 Then
                    Exit For
                End If
                If U_date(i, gyo) < R_date Then
                    cym = cym + 1
                    ' An entry before R_date with an empty U_zyo still uses up a slot, which
                    ' leaves that pair blank.
                    If U_zyo(i, gyo) <> "" Then

                        ' Unlike Choose in the picture method, an unknown going code sets an
                        ' explicit empty string here.
                        Select Case U_baba(i, gyo)
                            Case 1
                                mzs(0) = "良"
                            Case 2
                                mzs(0) = "稍"
                            Case 3
                                mzs(0) = "重"
                            Case 4
                                mzs(0) = "不"
                            Case Else
                                mzs(0) = ""
                        End Select

                        If U_siba(i, gyo) = 1 Then
                            buff = "芝"
                        Else
                            buff = "ダ"
                        End If

                        ' 指数
                        frm00Main.gridPrintBacyu.Item(6 + (cym - 1) * 2, i - 1).Value = Format(U_sisuu(i, gyo), "###") & vbCrLf & vbCrLf & "上り" & vbCrLf & Format(U_sisuu3f(i, gyo), "###")
                        frm00Main.gridPrintBacyu.Item(6 + (cym - 1) * 2, i - 1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                        '場所　日付　馬場　距離　レース名
                        If U_time(i, gyo) = 0 Then
                            mzs(1) = "-"
                        Else
                            mzs(1) = F_time(U_time(i, gyo))
                        End If

                        If U_tuka(i, 1, gyo) > 0 Then
                            mzs(2) = CStr(U_tuka(i, 1, gyo))
                            If U_tuka(i, 2, gyo) > 0 Then
                                mzs(2) = mzs(2) & "-" & CStr(U_tuka(i, 2, gyo))
                                If U_tuka(i, 3, gyo) > 0 Then
                                    mzs(2) = mzs(2) & "-" & CStr(U_tuka(i, 3, gyo))
                                    If U_tuka(i, 4, gyo) > 0 Then
                                        mzs(2) = mzs(2) & "-" & CStr(U_tuka(i, 4, gyo))
                                    End If
                                End If
                            End If
                        Else
                            mzs(2) = ""
                        End If

                        ' 履歴情報
                        frm00Main.gridPrintBacyu.Item(7 + (cym - 1) * 2, i - 1).Value = U_zyo(i, gyo) & " " & Format(U_date(i, gyo), "MM/dd") & " " & mzs(0) & " " & buff & U_kyori(i, gyo) & vbCrLf & Left(U_rname(i, gyo), 10) & vbCrLf & U_cyaku(i, gyo) & "/" & U_tousuu(i, gyo) & " " & U_ninki(i, gyo) & "人 " & U_kisyu(i, gyo) & " " & Format(U_hutan(i, gyo), "00.0") & vbCrLf & mzs(1) & "(" & U_cyakusa(i, gyo) & ")  " & mzs(2)

                    End If
                End If
            Next

        Next i

        ' Columns are sized first so that row autosizing measures the text against the final
        ' column widths.
        frm00Main.gridPrintBacyu.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        frm00Main.gridPrintBacyu.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
        ' Mono sizes each row to the text alone and then draws no line that does not fit inside the cell's
        ' borders and margins: give the rows that room, as drawTaisen does.
        For i = 0 To R_tousuu - 1
            frm00Main.gridPrintBacyu.Rows(i).Height = frm00Main.gridPrintBacyu.Rows(i).Height + 6
        Next i

    End Sub

End Module
