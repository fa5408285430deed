''' <summary>
''' Reads race data from JV-Link and turns it into rows of the kaisai table in kaisai.mdb.
''' modLoadDataLab is the entry point. It initializes JV-Link, then calls modLoadRCOV, which opens a
''' data spec starting from the timestamp kept in Jra.ini and passes each record read to
''' ZclsDBImport.SetData. Next, modKaisaiRead scans the RACE table of JraVanDB.mdb and calls
''' modWriteKaisai for each selected row, and Module4.modKaisaiWrite runs last. Every step reports
''' progress through frm04DataLab's label and prgJVRead bar, and JV-Link is closed before each new
''' JVOpen.
''' </summary>
Module Module25
    Private RaceInfo As JVLink_Stluct.JV_RA_RACE
    Private UmaRace As JVLink_Stluct.JV_SE_RACE_UMA
    ''' <summary>
    ''' A new ZclsDBImport is assigned here at the start of every modLoadRCOV or modLoadRace pass,
    ''' so all records of one pass go to one instance.
    ''' </summary>
    Private objConnect As ZclsDBImport
    Public lDownloadCount As Long
    Public JVOpenFlg As Boolean

    '***************************************************************************
    '　機能：データラボからJRAへ接続しデータを読み込む（メイン）
    '　入力：
    '　出力：
    '　備考：
    '***************************************************************************
    Public Sub modLoadDataLab()
        '---------------------------------------------------------------------------
        '　機能：データラボからJRAへ接続しデータを読み込む（メイン）
        '　引数：
        '　戻値：
        '　備考：データラボ対応フォームから呼び出し
        '---------------------------------------------------------------------------
        Dim RtnLong As Long   'リターン値
        Dim saveDataKey As String 'ソフトウェアID

        'JV-LINK初期化
        saveDataKey = "YOUR_SOFTWARE_ID"


        ' JVOpen and JVRead in modLoadRCOV need this to have succeeded. Any nonzero code stops the
        ' whole load here, before either database is touched.
        RtnLong = frm04DataLab.AxJVLink1.JVInit(saveDataKey)
        If RtnLong <> 0 Then
            MsgBox("JVInitエラー" & " コード：" & CStr(RtnLong) & "：", MsgBoxStyle.Critical)
            frm04DataLab.Cursor = Cursors.Default
            Exit Sub
        End If
        '初期化
        frm04DataLab.Label1.Text = "DataLab.から読込中・・・（1/2）"
        ' Refresh paints the label now, because the reads that follow run on the UI thread.
        frm04DataLab.Refresh()

        '未登録出走予定（RACE・KISOI）読込
        If Not modLoadRCOV() Then Exit Sub
        frm04DataLab.Label1.Text = "開催情報の読込中・・・（2/2）"
        frm04DataLab.Refresh()
        ' modKaisaiRead shows its own error and returns nothing, so modKaisaiWrite below runs even
        ' when this read failed.
        modKaisaiRead()
        '開催情報から未登録レース情報を作成
        Module4.modKaisaiWrite()
        frm04DataLab.Label1.Text = ""
        MsgBox("読込を完了しました")

    End Sub

    ''' <summary>
    ''' Selects RACE rows with DataKubun 1, 2 or 7. It sends modWriteKaisai every row of kind 1 or
    ''' 2, plus rows of kind 7 whose MakeDate falls within the last seven days.
    ''' </summary>
    Sub modKaisaiRead()
        Dim rs0 As ADODB.Recordset = New ADODB.Recordset
        Dim rs1 As ADODB.Recordset = New ADODB.Recordset
        Dim strSQL As String
        Dim dataKubun As String 'データ区分
        Dim JyoCD As String     '場コード
        Dim Kaiji As String     '回次
        Dim Nichiji As String   '日次
        Dim Year As String      '年次
        Dim MonthDay As String  'レース日付
        Dim makeDate As Date    '作成月日
        Dim recordSpec As String 'レコード種別ID

        frm04DataLab.prgJVRead.Value = 0

        Try
            '（2）JraVanDB.mdbのレース情報すべてを読み込み
            ADO_dbOpen(1, F_appPath() + "\JraVanDB.mdb", "")
            strSQL = "SELECT * FROM RACE"
            strSQL = strSQL + " WHERE DataKubun = '1' OR DataKubun = '2' OR DataKubun = '7'"
            ' A keyset cursor gives a real RecordCount, which serves as both the loop bound and
            ' the progress maximum.
            rs0.Open(strSQL, dbCon01, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rs0.RecordCount > 0 Then
                frm04DataLab.prgJVRead.Maximum = rs0.RecordCount
                frm04DataLab.Refresh()
                For i As Integer = 0 To rs0.RecordCount - 1
                    frm04DataLab.prgJVRead.Value = i
                    If (i Mod 100) = 0 Then
                        '100行おきに描画
                        frm04DataLab.Refresh()
                    End If
                    dataKubun = rs0.Fields("DataKubun").Value
                    Dim makeDate0 As String = rs0.Fields("MakeDate").Value
                    ' MakeDate is expected as eight digits: four for the year, two for the month,
                    ' two for the day. It is rebuilt with slashes so CDate can parse it. A value
                    ' in any other form throws and ends the whole scan in the Catch below.
                    makeDate = CDate(Mid(makeDate0, 1, 4) & "/" & Mid(makeDate0, 5, 2) & "/" & Mid(makeDate0, 7, 2))
                    ' Kinds 1 and 2 always pass. Kind 7 passes only when MakeDate is later than
                    ' today minus seven days, so a row made six days ago is kept and one made
                    ' eight days ago is skipped.
                    If dataKubun = "1" Or dataKubun = "2" Or (makeDate > Date.Today.AddDays(-7)) Then
                        frm04DataLab.prgJVRead.Value = frm04DataLab.prgJVRead.Value + 1
                        frm04DataLab.Refresh()
                        recordSpec = rs0.Fields("RecordSpec").Value
                        Year = rs0.Fields("Year").Value
                        MonthDay = rs0.Fields("MonthDay").Value
                        JyoCD = rs0.Fields("JyoCD").Value
                        Kaiji = rs0.Fields("Kaiji").Value
                        Nichiji = rs0.Fields("Nichiji").Value
                        Call modWriteKaisai(recordSpec, dataKubun, Year, MonthDay, JyoCD, Kaiji, Nichiji)
                    End If
                    ' The cursor must advance on every iteration, kept or not, because the loop
                    ' counts to the RecordCount taken before it.
                    rs0.MoveNext()
                Next
            Else
                ' With no matching rows, the recordset and connection are closed and kaisai is
                ' left untouched.
                rs0.Close()
                dbCon01.Close()
                Return
            End If
            rs0.Close()
            dbCon01.Close()
        Catch ex As Exception
            ' On this path the close calls above are not reached. The method returns normally
            ' after the message.
            MsgBox("開催情報を読込めません。")
        End Try

    End Sub
    '---------------------------------------------------------------------------
    '　機能：開催情報レコードにデータを書込（kaisai.mdbのkaisaiテーブル）
    '　引数：RecordSpec　　：レコード種別ID
    '　　　　DataKubun　　：データ区分
    '　　　　Year　　　　：年
    '　戻値：
    '　備考：
    '---------------------------------------------------------------------------
    Private Sub modWriteKaisai(ByVal RecordSpec As String, ByVal DataKubun As String, ByVal Year As String, _
                                ByVal MonthDay As String, ByVal JyoCD As String, ByVal Kaiji As String, ByVal Nichiji As String)
        ' Each call opens and closes its own OleDb connection to kaisai.mdb, so every row written
        ' costs one connection.
        Dim cn As New OleDb.OleDbConnection
        Dim cmd As New OleDb.OleDbCommand
        Dim CNT As Integer
        Dim strSQL As String
        cn.ConnectionString = _
            "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & _
            F_appPath() & "\kaisai.mdb" & _
            ";Persist Security Info=True;Jet OLEDB:Database Password="
        cmd.Connection = cn
        cn.Open()
        ' A row counts as already present when Year02, MonthDay and JyoCD match. Kaiji and Nichiji
        ' are not compared, so a second RACE row for the same venue and day adds nothing.
        strSQL = "SELECT COUNT(*) FROM kaisai WHERE Year02 = ? AND "
        strSQL = strSQL & "MonthDay = ? AND "
        strSQL = strSQL & "JyoCD = ?"
        cmd.CommandText = strSQL
        ' OleDb binds ? placeholders by position, not by name. The AddWithValue calls must stay in
        ' the same order as the placeholders.
        cmd.Parameters.AddWithValue("@Year02", Year)
        cmd.Parameters.AddWithValue("@MonthDay", MonthDay)
        cmd.Parameters.AddWithValue("@JyoCD", JyoCD)
        CNT = cmd.ExecuteScalar()

        If CNT = 0 Then
            ' The insert creates the row holding only its key, R_code, which is JyoCD, Year and
            ' MonthDay concatenated in that order. The UPDATE below then fills the other columns.
            strSQL = "INSERT INTO kaisai"
            strSQL = strSQL & " (R_code) VALUES("
            strSQL = strSQL & "?)"
            cmd.CommandText = strSQL
            ' Clearing is needed, or the three count parameters would take the first positions of
            ' the insert.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@R_code", JyoCD & Year & MonthDay)
            cmd.ExecuteNonQuery()

            strSQL = "UPDATE kaisai SET "
            strSQL = strSQL & "Year02 = ?,"
            strSQL = strSQL & "MonthDay = ?,"
            strSQL = strSQL & "JyoCD = ?,"
            strSQL = strSQL & "Kaiji = ?,"
            strSQL = strSQL & "Nichiji = ?,"
            ' Mid removes the comma left after the last SET item, so the WHERE clause attaches
            ' cleanly.
            strSQL = Mid(strSQL, 1, Len(strSQL) - 1)
            strSQL = strSQL & " WHERE R_code = ?;"
            cmd.CommandText = strSQL
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@Year02", Year)
            cmd.Parameters.AddWithValue("@MonthDay", MonthDay)
            cmd.Parameters.AddWithValue("@JyoCD", JyoCD)
            cmd.Parameters.AddWithValue("@Kaiji", Kaiji)
            cmd.Parameters.AddWithValue("@Nichiji", Nichiji)
            ' R_code is built exactly as in the insert, so the update hits the row just created.
            cmd.Parameters.AddWithValue("@R_code", JyoCD & Year & MonthDay)
            cmd.ExecuteNonQuery()
        End If

        cn.Close()
        cn.Dispose()

    End Sub


    '***************************************************************************
    '　機能：未登録出走予定（RACE・KISOI）を蓄積データに登録
    '　入力：
    '　出力：
    '　備考：（2）JVリードメイン
    '***************************************************************************
    Private Function modLoadRCOV() As Boolean
        '---------------------------------------------------------------------------
        '　機能：直前データの取得
        '　引数：
        '　戻値：失敗時False
        '　備考：データラボ対応フォームから呼び出し
        '---------------------------------------------------------------------------
        '   JVOpen()に指定する各種パラメータ
        Dim dataspec As String      'データ種別
        Dim fromtime As String      '提供データの範囲のうちの開始時刻
        Dim option_ As Long         'オプション

        '   JVOpen()で使用する各種変数
        Dim RtnLong As Long         '   戻り値
        Dim readCount As Long       '   読み込みファイル数
        Dim downloadCount As Long   '   ダウンロードファイル数
        Dim buff As String          '   提供された情報のバッファ領域
        Dim FileName As String      '   提供されたファイルが格納されている情報ファイルの場所
        Dim objIni As cIni
        Dim saveDataKey As String '最新ファイルのタイムスタンプ保存用

        Try
            objConnect = New ZclsDBImport               'データ書込用のクラスを呼び出す
            '初期化
            frm04DataLab.prgJVRead.Value = 0

            '    JVクローズ処理
            RtnLong = frm04DataLab.AxJVLink1.JVClose()


            'データ種別
            If booKanri Then
                dataspec = "TOKURACEDIFFYSCH"
                option_ = 1    ' 1:通常データ・2:今週データ
            Else
                '直前データを取る
                dataspec = "TOKURACETCOVRCOV"
                option_ = 2    ' 1:通常データ・2:今週データ
            End If

            objIni = New cIni(F_appPath() + "\Jra.ini")
            ' When the key is missing, fourteen zeros are used, which asks for data from the start
            ' of the provided range.
            Dim Dtime As String = objIni.GetIniString("SpAnalyzer", "DataLab", "00000000000000")
            'データラボはじめの値を設定していなければ
            RtnLong = frm04DataLab.AxJVLink1.JVOpen(dataspec, Dtime, option_, readCount, downloadCount, saveDataKey)

            'JVOpen()処理
            Select Case RtnLong
                Case 0  '正常終了
                ' Exit Try still falls through to JVClose and to returning True, so the caller
                ' continues.
                Case -1 '    -1(正常):全レコード取得済み
                    MsgBox("データは最新です。" & RtnLong)
                    Exit Try
                Case Else
                    'エラー
                    MsgBox("JVOpenエラー" & "：" & CStr(RtnLong))
                    Exit Try
            End Select
            frm04DataLab.prgJVRead.Maximum = readCount
            ' When readCount is 0 the loop is skipped and RtnLong keeps JVOpen's 0, so the key is
            ' saved anyway.
            If readCount > 0 Then
                Do
                    '処理を行う
                    System.Windows.Forms.Application.DoEvents()

                    'ファイルより1行ずつのデータを読み込む
                    buff = New String(Chr(0), 110000)
                    FileName = New String(Chr(0), 256)
                    RtnLong = frm04DataLab.AxJVLink1.JVRead(buff, 110000, FileName)

                    ' JVRead()処理
                    Select Case RtnLong
                        ' Only 0 and the error codes end the loop. For -1 (file boundary) and -3
                        ' (downloading) it repeats, and DoEvents keeps the form responsive while
                        ' it waits.
                        Case 0
                            '    0(正常):全レコード取得済み（EOF）
                            frm04DataLab.prgJVRead.Value = frm04DataLab.prgJVRead.Maximum
                            Exit Do
                        Case -1
                            '    -1(正常):ファイルの切れ目
                            frm04DataLab.prgJVRead.Value = frm04DataLab.prgJVRead.Value + 1
                            frm04DataLab.Refresh()
                        Case -3
                            '    -3(その他):ダウンロード中
                        Case -201
                            '    -201(JVInit未実行)
                            MsgBox("JVInitが行われていません。")
                            Exit Do
                        Case -203
                            '    --203(JVOPEN未実行)
                            MsgBox("JVOpenが行われていません。")
                            Exit Do
                        Case -503
                            '    -503(ファイルが存在しない)
                            MsgBox(FileName & "が存在しません。")
                            Exit Do
                        ' A positive result is the number of bytes read, yet the full
                        ' 110000-character buffer is passed to SetData.
                        Case Is > 0
                            ' 上記以外で０より大きい値は、読み込んだバイトサイズ

                            Dim record_id As String
                            record_id = Mid(buff, 1, 2)                   'レコードID取得

                            '次に、レコード内の各種項目名と値を取り出す処理。
                            'オブジェクト名.SetData( 読み込む値[IN],サイズ(固定長110000)[IN] )
                            objConnect.SetData(buff, 110000)          'データをパースする処理
                    End Select
                Loop While RtnLong <> 0   'メイン処理
            End If
            ' The key is stored only when every record was read (0), not when the loop ended on
            ' -201, -203 or -503, so the next load reads those files again.
            If RtnLong = 0 Then objIni.SetIniString("SpAnalyzer", "DataLab", saveDataKey)

        Catch ex As Exception
            ' A failure is shown, JV-Link is closed, and the caller builds no schedule from it.
            MsgBox("DataLab.から読込めません。" & ex.Message)
            ' Closing here keeps the next load's initial JVClose and JVOpen from meeting a
            ' half-open session.
            frm04DataLab.AxJVLink1.JVClose()
            Exit Function    '失敗時終了
        End Try

        'JV-LINK終了
        RtnLong = frm04DataLab.AxJVLink1.JVClose()
        If RtnLong <> 0 Then
            MsgBox("JVClseエラー" & "：" & CStr(RtnLong))
        End If
        ' Reached after the normal close, including the JVOpen results left through Exit Try. Only
        ' the Exit Function in the Catch leaves the default False.
        modLoadRCOV = True
    End Function
    '--------------------------------------------------------------------------------
    '　機能：レース情報を取得する。（RACE）
    '　引数：
    '　戻値：無し（エラーはメッセージボックス出力）
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub modLoadRace()
        '   JVOpen()に指定する各種パラメータ
        Dim DataSpec As String      'データ種別
        Dim fromtime As String      '提供データの範囲のうちの開始時刻
        Dim option_ As Long         'オプション

        '   JVOpen()で使用する各種変数
        Dim RtnLong As Long         '   戻り値
        Dim readCount As Long       '   読み込みファイル数
        Dim downloadCount As Long   '   ダウンロードファイル数
        Dim buff As String          '   提供された情報のバッファ領域
        Dim FileName As String      '   提供されたファイルが格納されている情報ファイルの場所

        Try
            objConnect = New ZclsDBImport               'データ書込用のクラスを呼び出す
            '初期化
            frm04DataLab.prgJVRead.Value = 0

            '    JVクローズ処理
            RtnLong = frm04DataLab.AxJVLink1.JVClose()

            DataSpec = "RACE"
            fromtime = "00000000000000"
            option_ = 2    ' 1:通常データ・2:今週データ

            ' Nothing is passed in place of the last-file key, so this pass records no resume
            ' point.
            RtnLong = frm04DataLab.AxJVLink1.JVOpen(DataSpec, fromtime, option_, readCount, downloadCount, Nothing)

            'JVOpen()処理
            If RtnLong <> 0 Then
                'エラー
                MsgBox("JVOpenエラー" & "：" & CStr(RtnLong))
                Exit Try
            End If
            frm04DataLab.prgJVRead.Maximum = readCount
            If readCount > 0 Then
                '    読み込むファイルがあった場合は、ここから読み込み処理

                Do
                    '処理を行う
                    System.Windows.Forms.Application.DoEvents()

                    'ファイルより1行ずつのデータを読み込む
                    buff = New String(Chr(0), 110000)
                    FileName = New String(Chr(0), 256)
                    RtnLong = frm04DataLab.AxJVLink1.JVRead(buff, 110000, FileName)

                    ' JVRead()処理
                    Select Case RtnLong
                        Case 0
                            '    0(正常):全レコード取得済み（EOF）
                            frm04DataLab.prgJVRead.Value = frm04DataLab.prgJVRead.Maximum
                            Exit Do
                        Case -1
                            '    -1(正常):ファイルの切れ目
                            frm04DataLab.prgJVRead.Value = frm04DataLab.prgJVRead.Value + 1
                            frm04DataLab.Refresh()
                        Case -3
                            '    -3(その他):ダウンロード中
                        Case -201
                            '    -201(JVInit未実行)
                            MsgBox("JVInitが行われていません。")
                            Exit Do
                        Case -203
                            '    --203(JVOPEN未実行)
                            MsgBox("JVOpenが行われていません。")
                            Exit Do
                        Case -503
                            '    -503(ファイルが存在しない)
                            MsgBox(FileName & "が存在しません。")
                            Exit Do
                        Case Is > 0
                            ' 上記以外で０より大きい値は、読み込んだバイトサイズ
                            Dim record_id As String
                            record_id = Mid(buff, 1, 2)                   'レコードID取得

                            '次に、レコード内の各種項目名と値を取り出す処理。
                            'オブジェクト名.SetData( 読み込む値[IN],サイズ(固定長110000)[IN] )
                            objConnect.SetData(buff, 110000)          'データをパースする処理

                    End Select
                Loop While RtnLong <> 0
            End If

        Catch
            ' An exception ends the method with no message and skips the JVClose below.
            Exit Sub
        End Try

        'JV-LINK終了
        RtnLong = frm04DataLab.AxJVLink1.JVClose()
        If RtnLong <> 0 Then
            MsgBox("JVClseエラー" & "：" & CStr(RtnLong))
        End If

    End Sub

End Module
