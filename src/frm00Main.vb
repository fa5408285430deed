' Main-window event handlers: loading runs a single-instance check and a fixed chain of setup
' routines, and every later menu, toolbar, combo and grid event hands off to shared module
' routines. The runner on display is held in the shared nowUno, which grid clicks, the
' previous/next buttons and the scroll bar pass to drawGraph. Race loading reads the date, venue
' and race number from combo text and chooses one of two readers by booJraVan. Resizing is tracked
' in intFrmWidth, intFrmHeight and intFrmState so only the change since the last layout is added
' to the tab and grids. Other handlers export indices to CSV, print, and rewrite Jra.ini keys that
' only take effect after a restart.
Imports ADODB
Imports System.IO

Public Class frm00Main

    Private Sub frm00Main_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load


        '二重起動チェック
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then   '二重起動チェック
                                                                                               'すでに起動していると判断する場合の処理


            Application.Exit()
            Exit Sub
        End If

        'appファォルダが存在するか否か？
        Call appFolderCheck()

        'JRA-VAN Data Lab.が、インストールされているか否か？
        Call modVanHantei()

        '最初に初期設定（定数設定、初期操作設定）を行う。
        Call subSetConst()

        '馬柱初期状態では非表示
        gridPrintBacyu.Visible = False
        '前に、次にボタン使用不能
        ToolStripButton4.Enabled = False
        ToolStripButton5.Enabled = False

        Me.MinimumSize = New Size(1000, 700)

        Me.Text = "中央競馬スピードAnalyzerGold Ver" & Mid(My.Application.Info.Version.ToString, 1, 5)

        '次に有効期限読込「KEY.MDB」
        Call subSetKigen()

        '開催場のコンボボックスセット
        Call setCmb()

        '保存フォルダ、有効期限、対象年月がセットされていないフラグが１つでもある場合は
        'フォルダ指定、有効期限入力、対象年月指定を表示する。
        Call subKanri()


        '最新版チェック
        Call checkVersion()

        ' This size is the baseline subChengeSize subtracts from, so it must be taken after
        ' MinimumSize is applied and before any resize event is handled.
        intFrmWidth = Me.Width
        intFrmHeight = Me.Height

        'JRA-VAN Data Lab.操作の設定
        Call modJraVanKirikae()


    End Sub

    Private Sub 終了ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 終了ToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ToolStripButton3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton3.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles butKanri.Click
        '管理メニュー
        frm02Kanri.Show()
    End Sub

    Private Sub txtTarDate_TextChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub DataGridView1_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick

        ' Row 0 is the heading row; runner k is on row k, as the previous and next buttons count.
        If DataGridView1.CurrentCell.RowIndex < 1 Then Exit Sub
        ' nowUno is shared with the previous/next buttons and the scroll bar, so they keep working
        ' from whichever runner was last clicked.
        nowUno = DataGridView1.CurrentCell.RowIndex

        Call drawGraph(nowUno)


    End Sub

    Private Sub ToolStripButton4_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton4.Click

        '前に表示する馬を選択する
        If nowUno - 1 = 0 Then
            nowUno = R_tousuu
        Else
            nowUno = nowUno - 1
        End If

        Call drawGraph(nowUno)

    End Sub

    Private Sub ToolStripButton5_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton5.Click


        '次に表示する馬を選択する
        If nowUno + 1 > R_tousuu Then
            nowUno = 1
        Else
            nowUno = nowUno + 1
        End If

        Call drawGraph(nowUno)

    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        Dim strPlace As String
        Dim tarDate As Date
        Dim raceNo As Integer


        ' The combo text is read by position: characters 1–10 must form a date CDate accepts, and
        ' characters 15–16 are the venue code.
        strPlace = Mid(ComboBox1.Text, 15, 2)
        tarDate = CDate(Mid(ComboBox1.Text, 1, 10))

        ' The race number is everything before the first "R", e.g. "11R" has InStr = 3, so Mid
        ' takes "11" and raceNo becomes 11.
        raceNo = CInt(Mid(cmbTarRaceNo.Text, 1, InStr(cmbTarRaceNo.Text, "R") - 1))


        ' booJraVan selects which reader fills the race data; both receive the same three parsed
        ' values.
        If booJraVan = False Then

            '旧DATALAB読込処理
            Call funRaceRead(strPlace, tarDate, raceNo)

        Else

            'JRA-VAN Data Lab.　DBからRACE,Shiteni,Horceを読込み
            Call funRaceReadJRA(strPlace, tarDate, raceNo)

        End If

    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Call anaSisuuTekisei()
    End Sub

    Private Sub cmbKikan_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbKikan.SelectedIndexChanged
        ' Pink marks a condition combo whose selection has been changed; the same pattern repeats
        ' for each condition combo below.
        cmbKikan.BackColor = Color.LightPink
    End Sub

    Private Sub cmbZyo_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbZyo.SelectedIndexChanged
        cmbZyo.BackColor = Color.LightPink
    End Sub

    Private Sub cmbSiba_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbSiba.SelectedIndexChanged
        cmbSiba.BackColor = Color.LightPink
    End Sub

    Private Sub cmbKyori_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbKyori.SelectedIndexChanged
        cmbKyori.BackColor = Color.LightPink
    End Sub

    Private Sub cmbBaba_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbBaba.SelectedIndexChanged
        cmbBaba.BackColor = Color.LightPink
    End Sub

    Private Sub cmbWaku_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbWaku.SelectedIndexChanged
        cmbWaku.BackColor = Color.LightPink
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        LinkLabel1.LinkVisited = True
        Process.Start("xdg-open", "http://www.racing-tools.example/")


    End Sub

    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs)

        Call subBabaFile()

    End Sub

    Private Sub HScrollBar1_ValueChanged(sender As System.Object, e As System.EventArgs) Handles HScrollBar1.ValueChanged


        ' Only positions at or below -9 redraw, and Created stops drawing while the form is still
        ' being built; the shift is 30 per step, e.g. -9 gives 0 and -12 gives (-12 + 9) * 30 =
        ' -90.
        If HScrollBar1.Value <= -9 AndAlso Created Then
            GraphShift = (HScrollBar1.Value + 9) * 30
            Call drawGraph(nowUno)
        End If

    End Sub

    Private Sub 馬場情報ファイルの更新ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 馬場情報ファイルの更新ToolStripMenuItem.Click

        Call subBabaFile()

    End Sub

    Private Sub cmbKikanT_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbKikanT.SelectedIndexChanged
        cmbKikanT.BackColor = Color.LightPink
    End Sub

    Private Sub cmbZyoT_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbZyoT.SelectedIndexChanged
        cmbZyoT.BackColor = Color.LightPink
    End Sub

    Private Sub cmbSibaT_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbSibaT.SelectedIndexChanged
        cmbSibaT.BackColor = Color.LightPink
    End Sub

    Private Sub cmbBabaT_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbBabaT.SelectedIndexChanged
        cmbBabaT.BackColor = Color.LightPink
    End Sub

    Private Sub cmbWakuT_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbWakuT.SelectedIndexChanged
        cmbWakuT.BackColor = Color.LightPink
    End Sub

    Private Sub Button2_Click_1(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Call anaTimeTekisei()
    End Sub

    Private Sub グラフToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles グラフToolStripMenuItem.Click

        'タブのindex=２のGraphをプリンタに印字する（全頭）
        Call printGraph()

    End Sub

    Private Sub 馬柱ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 馬柱ToolStripMenuItem.Click

        Call printBacyu()

    End Sub


    Private Sub PrintDocument1_PrintPage(sender As System.Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' Prints a single page by having gridPrintBacyu paint itself onto the printer Graphics
        ' instead of the screen.
        Dim g As Graphics = e.Graphics

        '描画処理などを行う
        Dim pArgs As PaintEventArgs
        Dim pt As Point = New Point(0, 0)
        ' The clip rectangle takes the form's size, not the grid's, so any part of the grid beyond
        ' it is not painted.
        Dim rect As Rectangle = New Rectangle(pt, Me.Size)
        pArgs = New PaintEventArgs(g, rect)
        Me.InvokePaint(gridPrintBacyu, pArgs)

    End Sub


    Private Sub グラフ印刷ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles グラフ印刷ToolStripMenuItem.Click

        Call printGraph()

    End Sub

    Private Sub 馬柱印刷ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 馬柱印刷ToolStripMenuItem.Click

        Call printBacyu()

    End Sub

    Private Sub Picture1_Click(sender As System.Object, e As System.EventArgs) Handles Picture1.Click

        ' Cursor.Position is in screen coordinates, so it is converted to Picture1's client
        ' coordinates before drawDetail uses it.
        Dim posi As Point = Picture1.PointToClient(Cursor.Position)

        Call drawDetail(posi.X, posi.Y)

    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs)
        Dim strPlace As String
        Dim tarDate As Date
        Dim raceNo As Integer


        ' Unlike Button1_Click, the venue comes from the first two characters of cmbTarZyo rather
        ' than characters 15–16 of ComboBox1.
        strPlace = Mid(cmbTarZyo.Text, 1, 2)
        tarDate = CDate(Mid(ComboBox1.Text, 1, 10))

        raceNo = CInt(Mid(cmbTarRaceNo.Text, 1, InStr(cmbTarRaceNo.Text, "R") - 1))

        ' The race number cycles 1 to 12, e.g. 12R becomes 1R, and the combo is rewritten before
        ' the read so it shows the race being loaded.
        If raceNo < 12 Then
            raceNo = raceNo + 1
        Else
            raceNo = 1
        End If

        cmbTarRaceNo.Text = CStr(raceNo) & "R"

        Call funRaceRead(strPlace, tarDate, raceNo)

    End Sub

    Private Sub frm00Main_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

        Call subChengeSize()

    End Sub

    ''' <summary>
    ''' ResizeEnd follows a user drag, so maximizing and restoring are handled here instead:
    ''' maximizing relayouts at once and sets intFrmState to 2, and the next size change while that
    ''' state is set (the restore) relayouts again and clears it.
    ''' </summary>
    Private Sub frm00Main_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged

        'ウィンドウサイズ変更イベント

        If Me.WindowState = FormWindowState.Maximized Then

            Call subChengeSize()
            intFrmState = 2
            Exit Sub
        End If

        If intFrmState = 2 Then
            intFrmState = 0
            Call subChengeSize()
        End If
    End Sub

    ''' <summary>
    ''' Applies only the size change since the last layout to the tab and the two grids, so repeated
    ''' calls do not add the same change twice.
    ''' </summary>
    Private Sub subChengeSize()
        'ウィンドウサイズが変わった時の処理

        Dim widthBa As Integer
        Dim heightBa As Single
        Dim stWidthBa As Integer
        Dim stHeightBa As Integer


        widthBa = Me.Width
        heightBa = Me.Height

        ' Example: with a baseline of 1000 x 700 and a new size of 1200 x 750, each of the three
        ' controls grows by 200 in width and 50 in height.
        stWidthBa = widthBa - intFrmWidth
        stHeightBa = heightBa - intFrmHeight

        tab01.Width = tab01.Width + stWidthBa
        tab01.Height = tab01.Height + stHeightBa

        gridPrintBacyu.Width = gridPrintBacyu.Width + stWidthBa
        gridPrintBacyu.Height = gridPrintBacyu.Height + stHeightBa

        gridTaisen.Width = gridTaisen.Width + stWidthBa
        gridTaisen.Height = gridTaisen.Height + stHeightBa

        Me.Refresh()

        ' Storing the new size as the baseline is what makes the next call incremental; leaving it
        ' out would re-add the full difference every time.
        intFrmWidth = widthBa
        intFrmHeight = heightBa
        intFrmState = 0

    End Sub

    Private Sub cmbTarZyo_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbTarZyo.SelectedIndexChanged
        Call modKaisaiWrite()
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Call subBabaFile()
    End Sub

    Private Sub 指数のCSV出力ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 指数のCSV出力ToolStripMenuItem.Click

        'ファイル保存
        Dim fileKakunou As String

        'CSVファイルを開く
        Dim sSaveFileDialog As SaveFileDialog = New SaveFileDialog

        'デフォルトファイル名
        sSaveFileDialog.FileName = "新しいファイル.CSV"

        'フィルタ設定
        sSaveFileDialog.Filter = "CSVファイル(*.csv)|*.csv|すべてのファイル(*.*)|*.*"

        'フィルタ設定関連＞2番目に選択したすべてのファイルを設定
        sSaveFileDialog.FilterIndex = 2

        'タイトルバー設定
        sSaveFileDialog.Title = "保存先のファイルを選択してください"

        '復元設定
        sSaveFileDialog.RestoreDirectory = True

        '上書き時のメッセージボックス表示設定
        sSaveFileDialog.OverwritePrompt = True

        'パス存在チェックのメッセージ表示設定
        sSaveFileDialog.CheckPathExists = True

        ' Cancelling the dialog ends the export before any file is written.
        If sSaveFileDialog.ShowDialog() = DialogResult.OK Then
            Console.WriteLine(sSaveFileDialog.FileName)


        Else
            Exit Sub
        End If


        '入力用
        fileKakunou = ""

        Dim i As Integer
        Dim j As Long

        Dim swCSV As StreamWriter


        fileKakunou = fileKakunou & "枠番"
        fileKakunou = fileKakunou & ",馬番"
        fileKakunou = fileKakunou & ",馬名"

        fileKakunou = fileKakunou & vbCrLf

        ' Runners 1 to 18 are written, one row each, skipping any slot whose name is empty.
        For i = 1 To 18

            If U_name(i) <> "" Then

                fileKakunou = fileKakunou & U_waku(i, 0)
                fileKakunou = fileKakunou & "," & i
                fileKakunou = fileKakunou & "," & U_name(i)

                For j = 1 To 50

                    ' Zero indices are left out rather than written as empty fields, so later
                    ' values in the row move one column to the left.
                    If U_sisuu(i, j) <> 0 Then
                        ' Each index is rounded to a whole number with halves away from zero, e.g.
                        ' 72.5 becomes 73 and -72.5 becomes -73.
                        fileKakunou = fileKakunou & "," & CStr(Math.Round(U_sisuu(i, j), 0, MidpointRounding.AwayFromZero))
                    End If

                Next

                fileKakunou = fileKakunou & vbCrLf

            End If

        Next

        'ファイルオープン
        swCSV = New StreamWriter(sSaveFileDialog.FileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
        swCSV.WriteLine(fileKakunou)
        ' The text already ends in vbCrLf, so WriteLine and this extra WriteLine leave blank lines
        ' at the end of the file.
        swCSV.WriteLine()
        swCSV.Close()

        MsgBox(sSaveFileDialog.FileName & "へ出力しました")

    End Sub

    Private Sub オンラインマニュアルToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles オンラインマニュアルToolStripMenuItem.Click
        System.Diagnostics.Process.Start("xdg-open", "http://www.racing-tools.example/goldmanual.html")
    End Sub

    Private Sub ToolStripButton1_Click_1(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click

        frm04DataLab.Show()

    End Sub

    Private Sub JRAVANDataLab版への切替ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles JRAVANDataLab版への切替ToolStripMenuItem.Click

        Dim myResult As DialogResult

        myResult = MessageBox.Show(
            "JRA-VAN Data Lab.版へ切替しますか？",
            "質問",
            MessageBoxButtons.YesNoCancel,
            MessageBoxIcon.Warning,
            MessageBoxDefaultButton.Button2)

        If myResult = DialogResult.Yes Then

            ' Only the Site key in Jra.ini changes here; the running session is unaffected until
            ' the program is started again, hence the restart message and Close.
            Dim cIni As New cIni(F_appPath() & "\Jra.ini")

            cIni.SetIniString("SpAnalyzer", "Site", "VAN")

            MsgBox("プログラムを再起動してください。")
            Me.Close()


        ElseIf myResult = DialogResult.No Then

        ElseIf myResult = DialogResult.Cancel Then

        End If


    End Sub

    Private Sub データベースツールToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles データベースツールToolStripMenuItem.Click

    End Sub

    Private Sub データベースの初期化ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles データベースの初期化ToolStripMenuItem.Click

        Dim myResult As DialogResult
        Dim strSQL As String

        myResult = MessageBox.Show(
            "全てのDataLab.読込データが初期化されます。初期化しますか？",
            "質問",
            MessageBoxButtons.YesNoCancel,
            MessageBoxIcon.Warning,
            MessageBoxDefaultButton.Button2)

        If myResult = DialogResult.Yes Then

            'DataLab.読込データの消去
            Dim objIB As ZclsDBImport
            objIB = New ZclsDBImport

            ' Imported data is cleared first, then the kaisai table, then the INI key, so a
            ' failure partway leaves the later steps undone.
            objIB.ClearData("")

            'データベースをオープン
            gCon = New ADODB.Connection
            ' This assigns the shared gCon connection, so any open connection already held there
            ' is replaced.
            gCon.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & F_appPath() & "\kaisai.mdb;Persist Security Info=True;Jet OLEDB:Database Password=")


            '開催データを消去
            strSQL = "DELETE FROM kaisai"
            ' The DELETE has no WHERE clause, so every row in kaisai is removed.
            gCon.Execute(strSQL)

            gCon.Close()

            Dim cIni As New cIni(F_appPath() & "\Jra.ini")

            ' The DataLab key in Jra.ini is overwritten with a fixed value as the last step of the
            ' reset.
            cIni.SetIniString("SpAnalyzer", "DataLab", "00000000000000")


            MsgBox("初期化完了")


        ElseIf myResult = DialogResult.No Then

        ElseIf myResult = DialogResult.Cancel Then

        End If

    End Sub

    Private Sub 無料サイト版への切替ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 無料サイト版への切替ToolStripMenuItem.Click

        Dim myResult As DialogResult

        myResult = MessageBox.Show(
            "無料サイト版へ切替しますか？",
            "質問",
            MessageBoxButtons.YesNoCancel,
            MessageBoxIcon.Warning,
            MessageBoxDefaultButton.Button2
        )

        If myResult = DialogResult.Yes Then

            Dim cIni As New cIni(F_appPath() & "\Jra.ini")

            ' Writes "Free" to the same Site key the Data Lab switch sets to "VAN", so whichever
            ' switch ran last decides the mode after restart.
            cIni.SetIniString("SpAnalyzer", "Site", "Free")


            MsgBox("プログラムを再起動してください。無料サイト版は、予告無くサポートを終了する場合があります。JRA-VANのご利用をお勧めします。")
            Me.Close()


        ElseIf myResult = DialogResult.No Then

        ElseIf myResult = DialogResult.Cancel Then

        End If

    End Sub


    Private Sub ToolStripButton6_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton6.Click

        'レース一覧
        Call kaisaiWriteFirst()

    End Sub

End Class
