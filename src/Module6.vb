''' <summary>
''' Sets up the main form and the program's data files at startup and on demand. modVanHantei reads
''' the site mode from Jra.ini into booJraVan, which modJraVanKirikae and subSetConst then read, so
''' it has to run before them. subSetKigen reads the date stored in narbase.dat and sets booKigen,
''' which setCmb uses to decide how many race numbers to offer; subBabaFile replaces that file and
''' reruns both. subKanri sets booKanri, which makes checkVersion skip the online version check, and
''' that check can lead to autoVersionUp downloading and starting an updater. appFolderCheck creates
''' the data folder and seeds it with the shipped files.
''' </summary>
Module Module6
    Public Sub modVanHantei()
        Dim objIni As cIni = New cIni(F_appPath() & "\Jra.ini")

        ' booJraVan becomes True only for the exact value "VAN"; any other value, including the
        ' "Free" default argument, selects the free-site mode.
        If objIni.GetIniString("SpAnalyzer", "Site", "Free") = "VAN" Then
            booJraVan = True
        Else
            booJraVan = False
        End If
    End Sub

    Public Sub modJraVanKirikae() 'JRAVAN/無料 切り替え処理
        If booJraVan = True Then
            ' Both branches set the same four controls to opposite visibility, so calling this
            ' again after booJraVan changes fully switches the menus.
            With frm00Main
                .ToolStripButton1.Visible = True
                .JRAVANDataLab版への切替ToolStripMenuItem.Visible = False
                .データベースツールToolStripMenuItem.Visible = True
                .無料サイト版への切替ToolStripMenuItem.Visible = True
                .Text = "中央競馬スピードAnalyzerGold(JRA-VAN Data Lab.版) Ver" & Mid(My.Application.Info.Version.ToString, 1, 5)
            End With
        Else
            With frm00Main
                .ToolStripButton1.Visible = False
                .JRAVANDataLab版への切替ToolStripMenuItem.Visible = True
                .データベースツールToolStripMenuItem.Visible = False
                .無料サイト版への切替ToolStripMenuItem.Visible = False
                .Text = "中央競馬スピードAnalyzerGold Ver" & Mid(My.Application.Info.Version.ToString, 1, 5)
            End With
        End If
    End Sub

    Public Sub subSetConst() 'Const
        Dim arg As String

        arg = "札幌 函館 福島 新潟 東京 中山 中京 京都 阪神 小倉"
        ' Split gives a zero-based array while convZyo is one-based, so strZyoName(i - 1) and
        ' convZyo(i) name the same course, e.g. strZyoName(4) and convZyo(5) are both 東京.
        strZyoName = arg.Split(" ")

        booZyunkai = False

        convZyo(1) = "札幌"
        convZyo(2) = "函館"
        convZyo(3) = "福島"
        convZyo(4) = "新潟"
        convZyo(5) = "東京"
        convZyo(6) = "中山"
        convZyo(7) = "中京"
        convZyo(8) = "京都"
        convZyo(9) = "阪神"
        convZyo(10) = "小倉"

        ' objCodeConv is created only in this mode, so in free mode it stays unset.
        If booJraVan = True Then
            objCodeConv = New ZclsCodeConv
            objCodeConv.FileName = F_appPath() & "\CodeTable.csv"
        End If
    End Sub

    Public Sub setCmb()
        frm00Main.cmbTarZyo.Items.Clear()
        Dim i As Integer, j As Integer
        Dim now_year As Integer
        ' The year list gets the previous, current and next year, with the current one selected.
        now_year = CInt(Format(Now, "yyyy"))
        For i = -1 To 1
            frm00Main.cmbTarZyo.Items.Add(now_year + i)
        Next i
        frm00Main.cmbTarZyo.Text = now_year
        ' booKigen comes from subSetKigen, which must run first; with an outdated data file only
        ' "1R" is offered.
        If booKigen Then
            j = 12
        Else
            j = 1
        End If
        ' Items are appended without clearing, so a repeated call needs cmbTarRaceNo emptied
        ' first, as subBabaFile does.
        For i = 1 To j
            frm00Main.cmbTarRaceNo.Items.Add(CStr(i) & "R")
        Next i
        frm00Main.cmbTarRaceNo.DropDownStyle = ComboBoxStyle.DropDownList
        frm00Main.cmbTarRaceNo.Text = "1R"

        modKaisaiWrite()
    End Sub

    'ver1.3.5追加
    Public Sub subSetKigen()
        Dim objConnect As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & F_appPath() & "\narbase.dat;Persist Security Info=True;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER")
        Dim strSQL As String = "SELECT * FROM version"
        Dim adpAdapter As New OleDb.OleDbDataAdapter(strSQL, objConnect)
        Dim dsVersion As New DataSet("dsVersion")
        adpAdapter.Fill(dsVersion, "dsVersion")

        ' Only the first row of the version table is read; an empty table makes Rows(0) throw.
        datVersion = dsVersion.Tables(0).Rows(0)("newDate") 'version
        ' DateDiff counts whole days from the file date to now. Example: a file dated 10 days ago
        ' gives 10, over 7, so booKigen is False, the label turns red and frm03Kigen opens on top;
        ' a date in the future gives a negative count and counts as current.
        Dim dif_date As Integer = CInt(DateDiff(DateInterval.Day, datVersion, Now)) '値アップタイミングの設定
        If dif_date <= 7 Then
            booKigen = True
        Else
            booKigen = False
        End If
        If booKigen Then
            frm00Main.lblVersion.Text = "Gold情報ファイルは最新です。バージョン " & Format(datVersion, "yyyy/MM/dd") & "版"
            frm00Main.lblVersion.ForeColor = Color.Black 'クリア
        Else
            frm00Main.lblVersion.Text = "Gold情報ファイルを更新してください。各場1Rのみ読込可能です。" & ControlChars.CrLf & _
                                             "バージョン " & Format(datVersion, "yyyy/MM/dd") & "版"
            frm00Main.lblVersion.ForeColor = Color.Red
            frm03Kigen.Show()
            frm03Kigen.TopMost = True
        End If

        objConnect.Close()
        objConnect.Dispose()
    End Sub

    'GOLD情報ファイルの更新：ダウンロードしたファイルを選んで narbase.dat と置き換える
    Public Sub subBabaFile()
        Dim sOpenFileDialog As OpenFileDialog = New OpenFileDialog
        sOpenFileDialog.Title = "GOLD情報ファイルの選択"
        sOpenFileDialog.Filter = "GOLD情報ファイル(*.nar)|*.nar"
        If sOpenFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim strFile As String = sOpenFileDialog.FileName

        'Gold情報ファイルか？（version と T_kaisai が読めること）
        Dim datNew As Date
        Try
            Dim objConnect As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & strFile & ";Persist Security Info=True;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER")
            Dim dsBaba As New DataSet("dsBaba")
            ' Filling both tables checks that the file opens as the same kind of database and
            ' holds both tables; any failure, including an empty version table at Rows(0), lands
            ' in the Catch and the current narbase.dat is left untouched.
            Try
                Dim adpAdapter As New OleDb.OleDbDataAdapter("SELECT * FROM version", objConnect)
                adpAdapter.Fill(dsBaba, "version")
                adpAdapter = New OleDb.OleDbDataAdapter("SELECT * FROM T_kaisai", objConnect)
                adpAdapter.Fill(dsBaba, "T_kaisai")
            Finally
                objConnect.Close()
                objConnect.Dispose()
            End Try
            datNew = dsBaba.Tables("version").Rows(0)("newDate")
        Catch ex As Exception
            MsgBox("選択したファイルはGOLD情報ファイルではありません。更新しませんでした。")
            Exit Sub
        End Try

        ' The third argument overwrites the existing file; this copy runs only after the checks
        ' above passed.
        System.IO.File.Copy(strFile, F_appPath() & "\narbase.dat", True)

        '有効期限、レース番号、開催の再設定
        Call subSetKigen()
        ' setCmb appends race numbers, so the list is emptied first; subSetKigen runs before it so
        ' the new booKigen decides between 12 races and 1.
        frm00Main.cmbTarRaceNo.Items.Clear()
        Call setCmb()

        MsgBox("GOLD情報ファイルを更新しました。バージョン " & Format(datNew, "yyyy/MM/dd") & "版")
    End Sub

    'ver1.3.5追加
    Public Sub subKanri()
        ' The marker file is looked for under F_myPath, not F_appPath where the data files live;
        ' without it TabPage6 is taken out of tab01.
        If System.IO.File.Exists(F_myPath() & "\00kanri.id") = True Then
            booKanri = True 'ver1.3.9追加
            frm00Main.butKanri.Visible = True
        Else
            booKanri = False 'ver1.3.9追加
            frm00Main.butKanri.Visible = False
            frm00Main.tab01.TabPages.Remove(frm00Main.TabPage6)
        End If
    End Sub

    'ver1.3.5追加
    Public Sub checkVersion()
        ' Admin mode skips the online check entirely and leaves the status label as it was.
        If booKanri = True Then Exit Sub 'ver1.3.9追加

        ' With 3 retries up to four downloads are tried; on success strHtml holds the page text
        ' with line breaks removed.
        If FunWebReadHtml("http://www.version-info.example/versionjra.html", 3, "UTF-8") = True Then

            Dim webVer As Version
            Dim toolVer As Version

            ' Compared part by part, so that 1.3.10 is newer than 1.3.9.
            webVer = New Version(Trim(strHtml))
            toolVer = New Version(My.Application.Info.Version.ToString(3)) 'ver1.3.6 My.Application.Info.Version.ToString

            If webVer > toolVer Then
                frm00Main.ToolStripStatusLabel2.Text = "  :新しいバージョンがあります。バージョンアップをお願いします。"

                Dim dr As DialogResult
                dr = MessageBox.Show("新しいバージョンがあります。バージョンアップしますか？", _
                                     "質問", _
                                     MessageBoxButtons.YesNo, _
                                     MessageBoxIcon.Exclamation, _
                                     MessageBoxDefaultButton.Button2)
                '何が選択されたかを調べる
                If dr = DialogResult.Yes Then
                    autoVersionUp()
                ElseIf dr = DialogResult.No Then
                    ' Choosing No leaves the status text set above as a reminder.
                    Exit Sub
                End If
            Else
                frm00Main.ToolStripStatusLabel2.Text = ""
            End If
        Else
            frm00Main.ToolStripStatusLabel2.Text = "  :インターネットに接続できません。" 'ver1.3.6追加
        End If
    End Sub

    'ver1.3.5追加
    Public Sub autoVersionUp()
        Dim res As DialogResult
        Dim wc As New System.Net.WebClient()

        Try
            ' DownloadFile overwrites an earlier copy of the updater in the data folder.
            wc.DownloadFile("https://download.example/nar/JraGoldVersionUp.exe", F_appPath() & "\JraGoldVersionUp.exe")
            wc.Dispose()
        Catch ex As System.Exception
            wc.Dispose()
            MsgBox("ダウンロードに失敗しました。")
            Exit Sub
        End Try

        res = MessageBox.Show("差分ファイルのダウンロードに成功しました。バージョンアップしますか？", _
                                         "質問", _
                                         MessageBoxButtons.YesNo, _
                                         MessageBoxIcon.Exclamation, _
                                         MessageBoxDefaultButton.Button2)
        If res = DialogResult.Yes Then
            ' Process.Start does not wait for the updater; the main form is closed right after
            ' starting it.
            System.Diagnostics.Process.Start(F_appPath() & "\JraGoldVersionUp.exe")
            frm00Main.ToolStripStatusLabel2.Text = ""
            frm00Main.Close()
        ElseIf res = DialogResult.No Then
            Exit Sub
        End If
    End Sub

    'ver1.3.9追加
    Public Sub appFolderCheck()
        ' Seeding happens only when the folder is missing; an existing folder is never refreshed
        ' from F_myPath.
        If System.IO.Directory.Exists(F_appPath()) = False Then
            Try
                System.IO.Directory.CreateDirectory(F_appPath())
                System.Threading.Thread.Sleep(1000)
                ' With OnlyErrorDialogs a failed copy shows the system error dialog, and DoNothing
                ' means cancelling it raises no exception; an exception from any copy skips the
                ' remaining ones and shows one message.
                My.Computer.FileSystem.CopyFile( _
                        F_myPath() & "\narbase.dat", _
                        F_appPath() & "\narbase.dat", _
                        Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                        Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                My.Computer.FileSystem.CopyFile(F_myPath() & "\JraVanDB.mdb", F_appPath() & "\JraVanDB.mdb", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                My.Computer.FileSystem.CopyFile(F_myPath() & "\kaisai.mdb", F_appPath() & "\kaisai.mdb", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                My.Computer.FileSystem.CopyFile(F_myPath() & "\CodeTable.csv", F_appPath() & "\CodeTable.csv", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                System.Threading.Thread.Sleep(1000)
            Catch ex As System.Exception
                MsgBox("ファイルコピーエラー")
            End Try
        End If
    End Sub

End Module
