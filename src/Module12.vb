''' <summary>
''' Draws a horse's past-race chart onto two module-owned bitmaps, then shows them in the main
''' form's Picture1 (plot area) and Picture2 (legend strip). drawGraph clears both canvases, lays
''' out the controls and runs the layer routines in a fixed order. Each layer maps its value onto a
''' 0–100 vertical scale with Y = Sy + Gh*(100 - v)/100 and maps race date to X along the graph
''' width. Kyori records each race's X in graphX, which drawDetail later hit-tests to pop up that
''' race's details. The loop counters gyo and retu are module fields shared by every routine.
''' </summary>
Module Module12
    ''' <summary>
    ''' Sized from the picture box when the module is first initialized. drawGraph only clears and
    ''' redraws this bitmap, so it keeps that first size.
    ''' </summary>
    Dim canvas As New Bitmap(frm00Main.Picture1.Width, frm00Main.Picture1.Height)
    Dim g As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Left and top margins of the plot frame inside canvas. The scale labels and header text are
    ''' drawn in these margins.
    ''' </summary>
    Dim Sx As Single = 25
    Dim Sy As Single = 15

    Dim canvas2 As New Bitmap(frm00Main.Picture2.Width, frm00Main.Picture2.Height)
    Dim g2 As Graphics = Graphics.FromImage(canvas2)
    ''' <summary>
    ''' Sx02 is also subtracted from the plot width in drawGraph, leaving a right-hand margin on
    ''' canvas.
    ''' </summary>
    Dim Sx02 As Single = 10
    Dim Sy02 As Single = 25

    Dim tarPic As PictureBox    '外部指定のpicbox
    Dim tarForm As Form        '外部指定のform

    Dim Pw As Single        '大枠pic幅
    Dim Ph As Single        '大枠pic高さ
    Dim Gw As Single             'グラフ幅
    Dim Gh As Single             'グラフ高さ
    Dim X1 As Single
    Dim Y1 As Single
    Dim X2 As Single
    Dim Y2 As Single
    Dim zoom As Single

    ''' <summary>
    ''' Shared loop counters. drawDetail reads retu after its loop ends, so a routine that changes
    ''' retu between loops affects the others.
    ''' </summary>
    Dim gyo, gyo02, retu, retu02 As Integer
    Dim booGraphStress() As Boolean
    Dim strHantei As String

    ''' <summary>
    ''' X and Y are positions inside Picture1. A race is hit when X lies strictly within 6 px of its
    ''' graphX, so drawGraph (through Kyori) must have run for the current horse first. Only the
    ''' first matching race is shown.
    ''' </summary>
    Public Sub drawDetail(X As Integer, Y As Integer)
        Dim tekiyou(3) As String
        Dim tmpBitmap As Bitmap
        Dim tmpFont As Font
        Dim picDetail As PictureBox = frm00Main.PictureDetail
        Dim tmpGraph As Graphics
        Dim strTyoku As String

        ' Starts at 1, so index 0 can never open the detail box.
        For retu = 1 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then

                'あたり判定（x軸のみ）
                If ((graphX(retu) - 6) < X And (graphX(retu) + 6) > X) Then

                    ' A fresh bitmap is built for each hit. The previous image is disposed only
                    ' after the new one is ready.
                    tmpBitmap = New Bitmap(picDetail.Width, picDetail.Height)
                    tmpGraph = Graphics.FromImage(tmpBitmap)
                    tmpGraph.Clear(picDetail.BackColor)

                    tmpFont = New Font("MS UI Gothic", 9)

                    ' A zero time is shown as "-" rather than passed to F_time.
                    If U_time(U_no, retu) = 0 Then
                        tekiyou(1) = "-"
                    Else
                        tekiyou(1) = F_time(U_time(U_no, retu))
                    End If

                    ' Joins passing positions with "-" and stops at the first position that is
                    ' zero. For example, 3,3,2,0 gives "3-3-2".
                    If U_tuka(U_no, 1, retu) > 0 Then
                        tekiyou(2) = U_tuka(U_no, 1, retu)
                        If U_tuka(U_no, 2, retu) > 0 Then
                            tekiyou(2) = tekiyou(2) & "-" & U_tuka(U_no, 2, retu)
                            If U_tuka(U_no, 3, retu) > 0 Then
                                tekiyou(2) = tekiyou(2) & "-" & U_tuka(U_no, 3, retu)
                                If U_tuka(U_no, 4, retu) > 0 Then
                                    tekiyou(2) = tekiyou(2) & "-" & U_tuka(U_no, 4, retu)
                                End If
                            End If
                        End If

                    Else
                        tekiyou(2) = ""
                    End If

                    ' Only the turf flag 1 adds "芝" before the distance.
                    If U_siba(U_no, retu) = 1 Then
                        tekiyou(3) = "芝"
                    End If

                    ' Builds three lines of text: venue, date, surface and distance; the race name
                    ' cut to 10 characters; then finish/field size, popularity, jockey, weight
                    ' carried (format 00.0), time, margin and passing order.
                    strTyoku = U_zyo(U_no, retu) & " " & Format(U_date(U_no, retu), "MM/dd") & " " & tekiyou(0) & " " & tekiyou(3) & U_kyori(U_no, retu) & vbCrLf & Left(U_rname(U_no, retu), 10) & vbCrLf & U_cyaku(U_no, retu) & "/" & U_tousuu(U_no, retu) & " " & U_ninki(U_no, retu) & "人" & " " & U_kisyu(U_no, retu) & " " & Format(U_hutan(U_no, retu), "00.0") & vbCrLf & tekiyou(1) & "(" & U_cyakusa(U_no, retu) & ")  " & tekiyou(2)
                    tmpGraph.DrawString(strTyoku, tmpFont, Brushes.Black, 1, 1)
                    tmpGraph.Dispose() : tmpFont.Dispose()

                    If picDetail.Image IsNot Nothing Then picDetail.Image.Dispose()
                    picDetail.Image = tmpBitmap
                    Exit For
                Else
                    ' Each non-empty race that misses hides the box. A later hit in the same loop
                    ' shows it again at the end.
                    picDetail.Visible = False
                End If
            End If
        Next
        ' When the loop ends without Exit For, retu equals lngMaxRireki + 1. That means no hit, so
        ' the box stays hidden and is not moved.
        If retu > lngMaxRireki Then
            Exit Sub
        End If
        ' Converts the mouse point to form coordinates by adding Picture1's location, so the box
        ' opens at the cursor.
        picDetail.Location = New Point(X + frm00Main.Picture1.Location.X, Y + frm00Main.Picture1.Location.Y)
        picDetail.Visible = True
        picDetail = Nothing

    End Sub

    ''' <summary>
    ''' Full redraw for horse tarNo, which also becomes the shared U_no. Order matters. The grid
    ''' goes first, and later layers paint over earlier ones. Kyori fills graphX for drawDetail. The
    ''' canvases are assigned to the picture boxes only after all drawing is done.
    ''' </summary>
    Public Sub drawGraph(ByVal tarNo As Integer)     ' グラフ表示
        frm00Main.PictureDetail.Visible = False

        ' Places Picture2 1 px to the right of Picture1 and the scrollbar 1 px below it, matching
        ' Picture1's width.
        frm00Main.Picture2.Location = New Point(frm00Main.Picture1.Left + frm00Main.Picture1.Width + 1, frm00Main.Picture1.Top)
        frm00Main.HScrollBar1.Width = frm00Main.Picture1.Width
        frm00Main.HScrollBar1.Top = frm00Main.Picture1.Top + frm00Main.Picture1.Height + 1
        g.Clear(frm00Main.Picture1.BackColor)
        g2.Clear(frm00Main.Picture2.BackColor)
        zoom = 0.9F
        U_no = tarNo
        Pw = frm00Main.Picture1.Width
        Ph = frm00Main.Picture1.Height
        ' Plot area size. For example, with a 600×400 Picture1, Gw = 600-25-10 = 565 and Gh =
        ' 400-15-25 = 360.
        Gw = Pw - Sx - Sx02
        Gh = Ph - Sy - Sy02

        罫線()

        U_label()

        drawSPsisuu()
        draw3fsisuu()
        Taizyu()

        Baba()
        Tuka()
        Cyaku()
        Waku()
        Kyori()

        ' The title is drawn only while the management form is visible. Its combo box picks no
        ' title, a title at y=30 or a title at y=370.
        If frm02Kanri.Visible Then
            ' 表題
            Select Case frm02Kanri.cmbInstaHyodai.Text

                Case "表題無し"

                Case "表題上"
                    insta_label(30)

                Case "表題下"
                    insta_label(370)

            End Select
        End If

        frm00Main.Picture1.Image = canvas
        frm00Main.Picture2.Image = canvas2

        ' Resets columns 2 and 3 of every horse row to white, then highlights row tarNo. This
        ' works because row k holds horse k (see writeGraphGrid).
        For gyo = 1 To R_tousuu
            frm00Main.DataGridView1(2, gyo).Style.BackColor = Color.White
            frm00Main.DataGridView1(3, gyo).Style.BackColor = Color.White
        Next
        frm00Main.DataGridView1(2, tarNo).Style.BackColor = Color.LightBlue
        frm00Main.DataGridView1(3, tarNo).Style.BackColor = Color.LightBlue
        ' Mono repaints no cell for a Style change
        frm00Main.DataGridView1.Invalidate()

        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' グラフ画面の馬一覧。0行目は見出し、k行目がk番の馬（行クリックで nowUno = 行番号、drawGraph が2,3列目を色付け）。
    ''' </summary>
    Public Sub writeGraphGrid()
        Dim i As Integer

        ' Rebuilds the grid's shape every call: 4 read-only columns and R_tousuu+1 rows with no
        ' headers, so row 0 acts as a header row.
        With frm00Main.DataGridView1
            .AllowUserToAddRows = False
            .ColumnCount = 4
            .RowCount = R_tousuu + 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ReadOnly = True
            .DefaultCellStyle.Font = New Font("MSゴシック", 9)

            .Item(0, 0).Value = "枠"
            .Item(1, 0).Value = "馬番"
            .Item(2, 0).Value = "印"
            .Item(3, 0).Value = "馬名"

            For i = 1 To R_tousuu
                ' Column 0 takes the gate number stored at race index 0 of U_waku.
                .Item(0, i).Value = U_waku(i, 0)
                .Item(1, i).Value = i
                .Item(2, i).Value = sirusi(i)
                .Item(3, i).Value = U_name(i)
            Next
            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End With

    End Sub


    ''' <summary>
    ''' ichi is the Y position on canvas. The text starts at the left margin Sx in 40pt bold blue
    ''' and is made from the management form's title text, the horse number and the horse name.
    ''' </summary>
    Private Sub insta_label(ByVal ichi As Single)
        ' 指定した場所にタイトル作成

        Dim drFont2 As Font = New Font("MS UI Gothic", 40, FontStyle.Bold)
        Dim strTitle As String

        strTitle = frm02Kanri.txtInstHyoudai.Text & " " & U_no & "番 " & U_name(U_no)
        g.DrawString(strTitle, drFont2, Brushes.Blue, Sx, ichi) ' フォントオブジェクトを使用して文字描画

        On Error GoTo 0
    End Sub


    ''' <summary>
    ''' Plots track condition as gray dots for races that have a nonzero SP index. Condition c maps
    ''' to 100-(c-1)*5, so 1 is at the top line and 4 is at 85 (Y = Sy + 0.15*Gh). Any runtime error
    ''' stops this layer only and shows a message.
    ''' </summary>
    Private Sub Baba()
        ' 指定した場所に馬場

        On Error GoTo Err_btnSave_Click

        Dim drPen2 As New Pen(Color.Crimson, 3)
        Dim r1 As Single = 12

        drPen2.DashStyle = Drawing2D.DashStyle.Solid
        Dim drFont2 As Font = New Font("MS UI Gothic", 9)

        For retu = 0 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then
                If U_sisuu(U_no, retu) <> 0 Then
                    ' X mapping: the day offset from R_date, minus GraphShift, divided by
                    ' tarkikan, plus 1, scaled by Gw. An offset equal to GraphShift lands on the
                    ' right edge, and GraphShift - tarkikan lands on the left edge. Other layers
                    ' use the same formula.
                    X1 = Sx + Gw * (1 + ((DateDiff(DateInterval.Day, R_date, U_date(U_no, retu), FirstDayOfWeek.Sunday) - GraphShift) / tarkikan))
                    Dim tmpBaba As Single
                    tmpBaba = 100 - ((U_baba(U_no, retu) - 1) * 5)

                    Y1 = Sy + Gh * ((100 - tmpBaba) / 100)
                    g.FillEllipse(Brushes.Gray, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)

                End If
            End If
        Next

        Dim babaChar As String
        ' Legend on Picture2 at x=40, using the same vertical mapping as the dots so that each
        ' label lines up with its level.
        For gyo = 1 To 4

            Select Case gyo
                Case 1
                    babaChar = "良"
                Case 2
                    babaChar = "稍"
                Case 3
                    babaChar = "重"
                Case 4
                    babaChar = "不"
                Case Else

            End Select

            X1 = 40
            Dim tmpBaba As Single
            tmpBaba = 100 - ((gyo - 1) * 5)

            Y1 = Sy + Gh * ((100 - tmpBaba) / 100)

            g2.FillEllipse(Brushes.Gray, X1, Y1 - (r1 / 2), r1, r1)
            g2.DrawString(babaChar, drFont2, Brushes.Gray, X1 + r1 + 2, Y1 - 5)
        Next

        On Error GoTo 0
        Exit Sub
Err_btnSave_Click:
        On Error GoTo 0
        MsgBox("cyakuエラー(err-AD09)")
    End Sub


    ''' <summary>
    ''' Plots the first passing position as crimson squares. A position p below 10 maps to
    ''' 100-(p-1)*5, so 3 gives 90. A position of 10 or more is drawn at 50 (the middle line),
    ''' because the scale only covers 1–9.
    ''' </summary>
    Private Sub Tuka()
        ' 指定した場所に通過

        On Error GoTo Err_btnSave_Click

        Dim drPen2 As New Pen(Color.Crimson, 3)
        Dim r1 As Single = 6

        drPen2.DashStyle = Drawing2D.DashStyle.Solid
        Dim drFont2 As Font = New Font("MS UI Gothic", 9)
        Dim drFont3 As Font = New Font("MS UI Gothic", 8)

        For retu = 0 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then
                If U_sisuu(U_no, retu) <> 0 Then
                    X1 = Sx + Gw * (1 + ((DateDiff(DateInterval.Day, R_date, U_date(U_no, retu), FirstDayOfWeek.Sunday) - GraphShift) / tarkikan))
                    Dim tmpTuka As Single
                    If U_tuka(U_no, 1, retu) < 10 Then
                        tmpTuka = 100 - ((U_tuka(U_no, 1, retu) - 1) * 5)
                    Else
                        tmpTuka = 50
                    End If

                    Y1 = Sy + Gh * ((100 - tmpTuka) / 100)
                    g.DrawRectangle(drPen2, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)

                End If
            End If
        Next

        ' Legend for positions 1 to 9 at x=2, with the caption at the top-left corner of Picture2.
        For gyo = 1 To 9
            X1 = 2
            Dim tmpTuka As Single
            tmpTuka = 100 - ((gyo - 1) * 5)

            Y1 = Sy + Gh * ((100 - tmpTuka) / 100)

            g2.DrawRectangle(drPen2, X1, Y1 - (r1 / 2), r1, r1)
            g2.DrawString(gyo, drFont2, Brushes.Crimson, X1 + r1 + 2, Y1 - 5)
        Next
        g2.DrawString("一角通過", drFont3, Brushes.Crimson, 0, 0)

        On Error GoTo 0
        Exit Sub
Err_btnSave_Click:
        On Error GoTo 0
        MsgBox("cyakuエラー(err-AD09)")
    End Sub

    ''' <summary>
    ''' Plots the gate number on the lower band. Gate w maps to 40-(w-1)*5, so gate 1 is at 40 and
    ''' gate 8 is at 5, close to the bottom.
    ''' </summary>
    Private Sub Waku()
        ' 指定した場所に枠番

        On Error GoTo Err_btnSave_Click

        Dim drPen2 As New Pen(Color.DarkViolet, 3)
        Dim r1 As Single = 7

        drPen2.DashStyle = Drawing2D.DashStyle.Solid
        Dim drFont2 As Font = New Font("MS UI Gothic", 9)

        For retu = 0 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then
                If U_sisuu(U_no, retu) <> 0 Then
                    X1 = Sx + Gw * (1 + ((DateDiff(DateInterval.Day, R_date, U_date(U_no, retu), FirstDayOfWeek.Sunday) - GraphShift) / tarkikan))
                    Dim tmpWaku As Single
                    tmpWaku = 40 - ((U_waku(U_no, retu) - 1) * 5)

                    Y1 = Sy + Gh * ((100 - tmpWaku) / 100)
                    g.FillRectangle(Brushes.LightSeaGreen, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)

                End If
            End If
        Next
        For gyo = 1 To 8
            X1 = 2
            Dim tmpWaku As Single
            tmpWaku = 40 - ((gyo - 1) * 5)

            Y1 = Sy + Gh * ((100 - tmpWaku) / 100)
            g2.FillRectangle(Brushes.LightSeaGreen, X1, Y1 - (r1 / 2), r1, r1)
            g2.DrawString(gyo & "枠", drFont2, Brushes.LightSeaGreen, X1 + r1 + 2, Y1 - 5)
        Next

        On Error GoTo 0
        Exit Sub
Err_btnSave_Click:
        On Error GoTo 0
        MsgBox("cyakuエラー(err-AD09)")
    End Sub

    ''' <summary>
    ''' Plots body weight relative to the first nonzero weight found in loop order, which is always
    ''' drawn at 50. For example, a first weight of 480 and a later 486 give 56. Consecutive entries
    ''' are joined by lines. A zero weight breaks the line because X2 is reset to 0 and lines are
    ''' drawn only when X2 &gt; 0.
    ''' </summary>
    Private Sub Taizyu()
        ' 指定した場所に体重

        On Error GoTo Err_btnSave_Click

        Dim drPen2 As New Pen(Color.Black, 1)
        Dim r1 As Single = 5

        drPen2.DashStyle = Drawing2D.DashStyle.Solid
        Dim drFont2 As Font = New Font("MS UI Gothic", 9)

        Dim tmpTaizyu As Integer = 0
        X2 = 0
        Y2 = 0
        For retu = 0 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then
                ' Races with an empty venue are skipped without resetting X2, so the line bridges
                ' across them.
                If U_taizyu(U_no, retu) <> 0 Then
                    If tmpTaizyu = 0 Then
                        tmpTaizyu = U_taizyu(U_no, retu)
                    End If
                    X1 = Sx + Gw * (1 + ((DateDiff(DateInterval.Day, R_date, U_date(U_no, retu), FirstDayOfWeek.Sunday) - GraphShift) / tarkikan))
                    Dim tmpTaizyu2 As Single = U_taizyu(U_no, retu) - tmpTaizyu
                    tmpTaizyu2 = tmpTaizyu2 + 50

                    Y1 = Sy + Gh * ((100 - tmpTaizyu2) / 100)
                    If X2 > 0 Then
                        g.DrawLine(drPen2, X1, Y1, X2, Y2)
                    End If
                    g.FillRectangle(Brushes.Black, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)
                    X2 = X1
                    Y2 = Y1
                Else
                    X2 = 0
                    Y2 = 0
                End If

            End If
        Next
        ' Legend from -15 to +15 kg in steps of 5, which is the range that stays between 35 and 65
        ' on the scale.
        For gyo = -15 To 15 Step 5
            X1 = 90
            Dim tmpTaizyu2 As Single = gyo + 50

            Y1 = Sy + Gh * ((100 - tmpTaizyu2) / 100)
            g2.FillRectangle(Brushes.Black, X1, Y1 - (r1 / 2), r1, r1)
            g2.DrawString(gyo & "㎏", drFont2, Brushes.Black, X1 + r1 + 2, Y1 - 5)
        Next

        On Error GoTo 0
        Exit Sub
Err_btnSave_Click:
        On Error GoTo 0
        MsgBox("cyakuエラー(err-AD09)")
    End Sub


    ''' <summary>
    ''' Plots distance as violet circles and also stores each race's X in graphX for drawDetail.
    ''' Distances below 2500 map to 50+(d-1500)/100*5, so 1200 gives 35 and 2000 gives 75. Anything
    ''' 2500 or more is held at the top line.
    ''' </summary>
    Private Sub Kyori()
        ' 指定した場所に距離

        On Error GoTo Err_btnSave_Click

        Dim drPen2 As New Pen(Color.DarkViolet, 3)
        Dim r1 As Single = 7
        Dim drFont2 As Font = New Font("MS UI Gothic", 9)
        drPen2.DashStyle = Drawing2D.DashStyle.Solid

        For retu = 0 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then
                X1 = Sx + Gw * (1 + ((DateDiff(DateInterval.Day, R_date, U_date(U_no, retu), FirstDayOfWeek.Sunday) - GraphShift) / tarkikan))
                ' Set for every race with a venue, even when it has no index value, so drawDetail
                ' can hit-test every listed race.
                graphX(retu) = X1
                Dim tmpKyori As Single
                If U_kyori(U_no, retu) < 2500 Then
                    tmpKyori = 50 + (((U_kyori(U_no, retu)) - 1500) / 100 * 5)
                    Y1 = Sy + Gh * ((100 - tmpKyori) / 100)
                Else
                    tmpKyori = 100
                    Y1 = Sy + Gh * ((100 - tmpKyori) / 100)
                End If
                g.DrawEllipse(drPen2, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)

                ' Only distances strictly above 2500 get a number printed under the point, because
                ' they all share the top position. A distance of exactly 2500 also sits at the top
                ' but gets no label.
                If U_kyori(U_no, retu) > 2500 Then
                    g.DrawString(Format(U_kyori(U_no, retu), "#00"), drFont2, Brushes.Black, X1 - 15, Y1 + 10)
                End If

            End If
        Next
        For gyo = 900 To 2100 Step 100
            X1 = 40
            Dim tmpKyori As Single
            tmpKyori = 50 + (((gyo) - 1500) / 100 * 5)

            Y1 = Sy + Gh * ((100 - tmpKyori) / 100)
            g2.DrawEllipse(drPen2, X1, Y1 - (r1 / 2), r1, r1)
            g2.DrawString(gyo & "m", drFont2, Brushes.DarkViolet, X1 + r1 + 2, Y1 - 5)
        Next

        On Error GoTo 0
        Exit Sub
Err_btnSave_Click:
        On Error GoTo 0
        MsgBox("cyakuエラー(err-AD09)")
    End Sub

    ''' <summary>
    ''' Plots finishing position as a pink line. Position c maps to 100-(c-1)*5, so 1st is at the
    ''' top and 6th is at 75. A zero finish breaks the line in the same way as in Taizyu.
    ''' </summary>
    Private Sub Cyaku()
        ' 指定した場所に実着

        On Error GoTo Err_btnSave_Click

        Dim drPen2 As New Pen(Color.Pink, 1)
        Dim r1 As Single = 5

        drPen2.DashStyle = Drawing2D.DashStyle.Solid
        Dim drFont2 As Font = New Font("MS UI Gothic", 9)

        X2 = 0
        Y2 = 0
        For retu = 0 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then
                If U_cyaku(U_no, retu) <> 0 Then
                    X1 = Sx + Gw * (1 + ((DateDiff(DateInterval.Day, R_date, U_date(U_no, retu), FirstDayOfWeek.Sunday) - GraphShift) / tarkikan))
                    Dim tmpCyaku As Single
                    tmpCyaku = 100 - ((U_cyaku(U_no, retu) - 1) * 5)

                    Y1 = Sy + Gh * ((100 - tmpCyaku) / 100)
                    If X2 > 0 Then
                        g.DrawLine(drPen2, X1, Y1, X2, Y2)
                    End If
                    g.FillRectangle(Brushes.Pink, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)
                    X2 = X1
                    Y2 = Y1
                Else
                    X2 = 0
                    Y2 = 0
                End If
            End If
        Next

        For gyo = 1 To 6
            X1 = 90
            Dim tmpCyaku As Single
            tmpCyaku = 100 - ((gyo - 1) * 5)

            Y1 = Sy + Gh * ((100 - tmpCyaku) / 100)
            g2.FillRectangle(Brushes.Pink, X1, Y1 - (r1 / 2), r1, r1)
            g2.DrawString(gyo & "着", drFont2, Brushes.Pink, X1 + r1 + 2, Y1 - 5)
        Next

        On Error GoTo 0
        Exit Sub
Err_btnSave_Click:
        On Error GoTo 0
        MsgBox("cyakuエラー(err-AD09)")
    End Sub


    ''' <summary>
    ''' Writes the one-line header at the top of canvas. It shows mark, gate, number, name, age/sex
    ''' field, weight, jockey, weight carried, average and best index, and running style.
    ''' </summary>
    Private Sub U_label()

        Dim normalFont As Font = New Font("MS UI Gothic", 10)
        Dim strSenkou, strHeader As String

        ' Case order matters. 0 gives no style. Any other value below 2 (negatives included) gives
        ' 逃. Then below 3 gives 先, below 6 gives 差, and the rest give 追.
        Select Case anaSenkou(U_no, 0)
            Case 0

                strSenkou = ""

            Case Is < 2
                '逃げ

                strSenkou = "逃"
            Case Is < 3
                '先行

                strSenkou = "先"
            Case Is < 6
                '差し

                strSenkou = "差"
            Case Else
                '追込み

                strSenkou = "追"
        End Select


        strHeader = sirusi(U_no) & U_waku(U_no, 0) & "枠" & U_no & "番 " & U_name(U_no) & " " & U_seirei(U_no) & " " & U_taizyu(U_no, 0) & " " & U_kisyu(U_no, 0) & "(" & U_hutan(U_no, 0) & ")" & " 平均指数" & Format(spAve(U_no, 0), "##") & " 最高指数" & Format(spMax(U_no, 0), "##") & " " & U_kyakusitu(U_no, 0)
        g.DrawString(strHeader, normalFont, Brushes.Black, Sx, 0) ' フォントオブジェクトを使用して文字描画

        On Error GoTo 0
    End Sub


    ''' <summary>
    ''' Draws the closing-speed index as dashed blue circles. Each value is shifted by lngOrigin and
    ''' clamped to 0–100. When the race also has an SP index, a dashed vertical line joins the two
    ''' heights at the same X.
    ''' </summary>
    Private Sub draw3fsisuu()
        ' 指定した場所に上り指数
        Dim drPen2 As New Pen(Color.Blue, 1.5)
        Dim drPen As New Pen(Color.Blue, 2)
        Dim drFont As Font = New Font("MS UI Gothic", 10)
        drPen2.DashStyle = Drawing2D.DashStyle.Dash
        drPen.DashStyle = Drawing2D.DashStyle.Dash
        Dim r1 As Single = 11

        ' 線描画

        X2 = 0
        Y2 = 0
        ' Starts at index 1, so index 0 is never plotted by this layer or by drawSPsisuu.
        For retu = 1 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then
                If U_sisuu3f(U_no, retu) <> 0 Then

                    X1 = Sx + Gw * (1 + ((DateDiff(DateInterval.Day, R_date, U_date(U_no, retu), FirstDayOfWeek.Sunday) - GraphShift) / tarkikan))
                    Dim tmpSisuu As Single

                    Dim tmpSisuu3F As Single = U_sisuu3f(U_no, retu) - lngOrigin
                    If tmpSisuu3F > 100 Then
                        tmpSisuu = 100
                    ElseIf tmpSisuu3F < 0 Then
                        tmpSisuu = 0
                    Else
                        tmpSisuu = U_sisuu3f(U_no, retu) - lngOrigin
                    End If

                    Y1 = Sy + Gh * ((100 - tmpSisuu) / 100)
                    g.DrawEllipse(drPen, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)

                    If U_sisuu(U_no, retu) <> 0 Then
                        Dim tmpSisuu03 As Single = U_sisuu(U_no, retu) - lngOrigin
                        If tmpSisuu03 > 100 Then
                            tmpSisuu = 100
                        ElseIf tmpSisuu03 < 0 Then
                            tmpSisuu = 0
                        Else
                            tmpSisuu = U_sisuu(U_no, retu) - lngOrigin
                        End If

                        Y2 = Sy + Gh * ((100 - tmpSisuu) / 100)
                        g.DrawLine(drPen2, X1, Y1, X1, Y2)
                    End If

                Else
                    X2 = 0
                    Y2 = 0
                End If
            End If
        Next


        ' 表記
        X1 = 40
        ' Legend entry placed 19/20 of the way down the plot height on Picture2, just below the
        ' two SP entries at 17/20 and 18/20.
        Y1 = Sy + Gh * 19 / 20
        g2.DrawEllipse(drPen, X1 - (r1 / 2) + 3, Y1 - (r1 / 2), r1, r1)
        g2.DrawString("上り指数", drFont, Brushes.Blue, X1 + r1 + 2, Y1 - 5)

        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Draws the SP index as a connected blue line with a marker per race. The value minus
    ''' lngOrigin is clamped to 0–100. For example, with lngOrigin 20, 75 maps to 55 and Y = Sy +
    ''' 0.45*Gh. Green markers are turf races (U_siba nonzero) and blue markers are not.
    ''' </summary>
    Private Sub drawSPsisuu()
        ' 指定した場所にSP指数
        Dim drPen2 As New Pen(Color.Blue, 4)
        Dim drPenSiba As New Pen(Color.Green, 4)
        Dim drFont As Font = New Font("MS UI Gothic", 10)
        drPen2.DashStyle = Drawing2D.DashStyle.Solid
        drPenSiba.DashStyle = Drawing2D.DashStyle.Solid
        Dim r1 As Single = 15

        ' 線描画

        X2 = 0
        Y2 = 0
        For retu = 1 To lngMaxRireki
            If U_zyo(U_no, retu) <> "" Then
                If U_sisuu(U_no, retu) <> 0 Then

                    X1 = Sx + Gw * (1 + ((DateDiff(DateInterval.Day, R_date, U_date(U_no, retu), FirstDayOfWeek.Sunday) - GraphShift) / tarkikan))
                    Dim tmpSisuu As Single
                    Dim tmpSisuu03 As Single = U_sisuu(U_no, retu) - lngOrigin
                    If tmpSisuu03 > 100 Then

                        tmpSisuu = 100
                    ElseIf tmpSisuu03 < 0 Then
                        tmpSisuu = 0
                    Else
                        tmpSisuu = U_sisuu(U_no, retu) - lngOrigin
                    End If
                    Y1 = Sy + Gh * ((100 - tmpSisuu) / 100)
                    If X2 > 0 Then
                        g.DrawLine(drPen2, X1, Y1, X2, Y2)
                    End If

                    ' Outlined markers are used only when booKanri is set, U_babasa is 0 and
                    ' booZyunkai is off. Every other case gets a filled marker.
                    If booKanri And U_babasa(U_no, retu) = 0 And booZyunkai = False Then
                        If U_siba(U_no, retu) = 0 Then
                            g.DrawEllipse(drPen2, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)
                        Else
                            g.DrawEllipse(drPenSiba, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)
                        End If
                    Else
                        If U_siba(U_no, retu) = 0 Then
                            g.FillEllipse(Brushes.Blue, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)
                        Else
                            g.FillEllipse(Brushes.Green, X1 - (r1 / 2), Y1 - (r1 / 2), r1, r1)
                        End If
                    End If


                    Dim tmpZyo As String
                    ' The label is the venue's first character, or its first two when it starts
                    ' with the full-width "Ｊ".
                    If Mid(U_zyo(U_no, retu), 1, 1) = "Ｊ" Then
                        tmpZyo = Mid(U_zyo(U_no, retu), 1, 2)
                    Else
                        tmpZyo = Mid(U_zyo(U_no, retu), 1, 1)
                    End If


                    ' ｙ座標で文字表示の高さを変える
                    ' This test uses the unclamped value. Above 98 the label goes below the point,
                    ' because Y1 - 25 at the top of the frame would be above the canvas.
                    If tmpSisuu03 > 98 Then

                        g.DrawString(tmpZyo & Format(U_sisuu(U_no, retu), "#00"), drFont, Brushes.Black, X1 - 8, Y1 + 10)
                    Else
                        ' Above the point, races at a different venue than R_zyo show the venue
                        ' and same-venue races show the index value.
                        If R_zyo <> U_zyo(U_no, retu) Then
                            g.DrawString(tmpZyo, drFont, Brushes.Black, X1 - 8, Y1 - 25)
                        Else
                            g.DrawString(Format(U_sisuu(U_no, retu), "#00"), drFont, Brushes.Black, X1 - 8, Y1 - 25)
                        End If
                    End If
                    X2 = X1
                    Y2 = Y1
                Else
                    X2 = 0
                    Y2 = 0
                End If
            End If
        Next


        ' 表記
        X1 = 40
        Y1 = Sy + Gh * 17 / 20
        g2.FillEllipse(Brushes.Blue, X1 - (r1 / 2) + 3, Y1 - (r1 / 2), r1, r1)
        g2.DrawString("SP指数:ダート", drFont, Brushes.Blue, X1 + r1 + 2, Y1 - 5)
        X1 = 40
        Y1 = Sy + Gh * 18 / 20
        g2.FillEllipse(Brushes.Green, X1 - (r1 / 2) + 3, Y1 - (r1 / 2), r1, r1)
        g2.DrawString("SP指数:芝", drFont, Brushes.Green, X1 + r1 + 2, Y1 - 5)

        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Draws the frame, the grid, the index scale, the date axis and the base index line. It runs
    ''' first in drawGraph so that every layer paints over it.
    ''' </summary>
    Private Sub 罫線()
        '罫線
        Dim drPen As New Pen(Color.Black, 2)
        X1 = Sx
        Y1 = Sy
        X2 = Sx + Gw
        Y2 = Sy + Gh
        g.DrawRectangle(drPen, X1, Y1, X2 - X1, Y2 - Y1)

        Dim drPen02 As New Pen(Color.Black, 0.5)
        drPen02.DashStyle = Drawing2D.DashStyle.Dot

        ' Nine dotted lines split the height into tenths, which are steps of 10 on the 0–100
        ' scale.
        For gyo = 1 To 9
            X1 = Sx
            X2 = Sx + Gw
            Y1 = Sy + (Gh / 10 * gyo)
            Y2 = Y1
            g.DrawLine(drPen02, X1, Y1, X2, Y2)
        Next
        drPen02.DashStyle = Drawing2D.DashStyle.Solid
        ' Redraws the middle line (50) solid over its dotted one.
        For gyo = 5 To 5
            X1 = Sx
            X2 = Sx + Gw
            Y1 = Sy + (Gh / 10 * gyo)
            Y2 = Y1
            g.DrawLine(drPen02, X1, Y1, X2, Y2)
        Next

        ' 目盛
        Dim normalFont As Font = New Font("MS UI Gothic", 10)

        ' Scale labels run from lngOrigin+100 at the top down to lngOrigin+10 at the last dotted
        ' line. This matches the clamped index mapping.
        For gyo = 0 To 9
            X1 = 0
            Y1 = Sy + (Gh / 10 * (gyo)) - 5
            g.DrawString(((10 - gyo) * 10) + lngOrigin, normalFont, Brushes.Black, X1, Y1) ' フォントオブジェクトを使用して文字描画
        Next


        ' 垂直線
        retu = 30
        drPen02.DashStyle = Drawing2D.DashStyle.Dot
        ' 30 dotted vertical lines, evenly spaced across the width.
        For gyo = 1 To retu Step 1
            X1 = Sx + (Gw / retu * gyo)
            X2 = X1
            Y1 = Sy
            Y2 = Y1 + Gh
            g.DrawLine(drPen02, X1, Y1, X2, Y2)
        Next
        retu = 6
        ' Seven date labels, 70 days apart, from R_date - tarkikan + GraphShift. They match the
        ' point X mapping only when tarkikan is 420 (6 × 70).
        For gyo = 0 To retu Step 1
            Dim tmpLabelShift
            If gyo = retu Then

                ' The last label is pushed left when GraphShift is 0 and right otherwise.
                If GraphShift = 0 Then
                    tmpLabelShift = 10
                Else
                    tmpLabelShift = -10
                End If
            Else
                tmpLabelShift = 0
            End If
            X1 = Sx + (Gw / retu * gyo) - 10 - tmpLabelShift
            Y1 = Sy + Gh + 5
            g.DrawString(Format(R_date.AddDays(-tarkikan + (70 * gyo) + GraphShift), "M/d"), normalFont, Brushes.Black, X1, Y1) ' フォントオブジェクトを使用して文字描画
        Next

        ' 基準スピード指数線
        Dim tmpSisuu As Single = baseSisuu - lngOrigin
        ' Yellow horizontal line at baseSisuu, using the same lngOrigin shift as the index layers
        ' but without clamping.
        Y1 = Sy + Gh * ((100 - tmpSisuu) / 100)
        X1 = Sx
        X2 = Sx + Gw

        Dim drPenY As New Pen(Color.Yellow, 3)
        drPen02.DashStyle = Drawing2D.DashStyle.Dot
        g.DrawLine(drPenY, X1, Y1, X2, Y1)

    End Sub

End Module
