' Runs a batch over one race day or a range of days: for each venue held on a date it reads races
' 1 to 12 and writes a per-race HTML page, a database row and chart images, then builds venue
' PDFs, copies them to the shop folder and writes an index page and a list of titles. kikanZyunkai
' finds the dates in a range and calls yosouZyunkai once per date through the form's date box.
' yosouZyunkai sets the shared module state (tarDate, tarDirectori, strYoubi) and resets strIndex,
' strIndex02 and inCount. WebOut fills one row of that state per race, and WebOutIndex reads all
' of it, so WebOutIndex must run only after every race of the day is written. The race data
' (R_zyo, R_no, the U_ arrays and so on) comes from module-level values that are used after each
' successful funRaceReadJRA call.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ADODB
Imports System.IO
Imports System.Console
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Module Module18
    ''' <summary>
    ''' One row per race page written by WebOut, numbered from 1 by inCount: column 0 holds the link
    ''' HTML and column 1 the venue name. Row 0 and the row after the last one stay empty, and
    ''' WebOutIndex relies on that to find where a venue group starts and ends.
    ''' </summary>
    Dim strIndex(200, 1) As String
    ''' <summary>
    ''' Same rows as strIndex, using column 0 only; WebOutIndex takes its links from here for the
    ''' page it writes.
    ''' </summary>
    Dim strIndex02(200, 1) As String
    ''' <summary>
    ''' Runner count for each race number 1 to 12 of the venue being processed. It is reset to 0 at
    ''' the start of each venue and stays 0 for races that could not be read.
    ''' </summary>
    Public zyunkaiTousuu(12) As Integer
    Dim booRT As Boolean
    Dim strSQL, motoFile As String
    ''' <summary>
    ''' Number of rows used in strIndex and strIndex02; reset by yosouZyunkai and increased once per
    ''' WebOut call.
    ''' </summary>
    Dim inCount As Long
    Dim strKakiDate, strYoubi, strSuisyo As String
    ''' <summary>
    ''' Day being processed; set by yosouZyunkai from the form and used for folder and file names by
    ''' WebOut and WebOutIndex.
    ''' </summary>
    Dim tarDate As Date
    Dim tempZyo As String
    Dim ratingHtml As String
    Dim strDigital As String
    Dim strDigital2ch As String
    Dim tarDirectori As String
    Private Declare Function Unlha Lib "Unlha32.dll" (ByVal hWnd As Integer, ByVal szCmdLine As String, ByVal szOutput As String, ByVal dwSize As Integer) As Integer

    ''' <summary>
    ''' Processes every race day between the form's start and end dates. Only T_kaisai rows for the
    ''' start date's year are read. Rows come sorted by Year and MonthDay, so a date held at several
    ''' venues appears consecutively; comparing it with the previously kept date keeps it once. Each
    ''' date is then passed to yosouZyunkai through TextBox1 with bookikan True, so no completion
    ''' box appears per day.
    ''' </summary>
    Public Sub kikanZyunkai()
        Dim Tarfrom As Date = frm02Kanri.TextBox3.Text
        Dim tarTo As Date = frm02Kanri.TextBox4.Text
        ' Slots 1 to 100 hold the dates found. Slot 0 stays at the default Date, so the first
        ' comparison always differs. A 101st distinct date would index past the array.
        Dim strTarDateWork(100) As Date

        Dim targetDay As Date
        Dim strSQL As String
        Dim cts02 As New ADODB.Recordset
        Dim ct01 As New ADODB.Recordset
        ADO_dbOpen(1, F_appPath() & "\narbase.dat", "<DB_PASSWORD>")

        strSQL = "SELECT * FROM T_kaisai "
        strSQL = strSQL & "WHERE Year = '" & Format(Tarfrom, "yyyy") & "' "
        strSQL = strSQL & "ORDER BY Year , MonthDay;"
        cts02.Open(strSQL, dbCon01, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        Dim ix As Integer
        If cts02.RecordCount > 0 Then
            ix = 1
            While cts02.EOF = False
                ' MonthDay is a four-character MMdd string, so Year yyyy and MonthDay 0315 become
                ' yyyy/03/15, which is converted to a Date implicitly under Option Strict Off.
                targetDay = cts02.Fields("Year").Value & "/" & Mid(cts02.Fields("MonthDay").Value, 1, 2) & "/" & Mid(cts02.Fields("MonthDay").Value, 3, 2)
                If (targetDay >= Tarfrom And targetDay <= tarTo) Then
                    If targetDay <> strTarDateWork(ix - 1) Then
                        strTarDateWork(ix) = targetDay
                        ix = ix + 1
                    End If
                End If
                cts02.MoveNext()
            End While
        End If

        cts02.Close()
        dbCon01.Close()
        For ix = 0 To 100
            ' Unused slots hold the default Date, which is earlier than 1900/01/01, so only filled
            ' slots start a run; the string is converted to a Date for the comparison.
            If strTarDateWork(ix) > "1900/01/01" Then
                frm02Kanri.TextBox1.Text = Format(strTarDateWork(ix), "yyyy/MM/dd")
                yosouZyunkai(True)

            End If
        Next ix

    End Sub
    ''' <summary>
    ''' Processes the race day in frm02Kanri.TextBox1. It clears the output folders and lists the
    ''' venues held that day. For each venue it reads races 1 to 12 and writes pages, rows, images
    ''' and PDFs. Finally it writes the index page and the title list. bookikan True suppresses the
    ''' final message box.
    ''' </summary>
    Public Sub yosouZyunkai(ByVal bookikan As Boolean)

        ' Clearing the index arrays and inCount here makes WebOutIndex list only this day's races.
        ReDim strIndex(200, 1)
        ReDim strIndex02(200, 1)
        inCount = 0
        Dim ix As Long
        Dim strTarDate As String

        Dim ix02 As Long
        Dim strTarget, tarShop, FileCp, strPdfFile As String
        tarDirectori = F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証"
        strTarget = F_kanriDrive() & "\VB\Shop"
        tarDate = frm02Kanri.TextBox1.Text
        strYoubi = F_chengeYoubi(tarDate)
        strTarDate = tarDirectori & "\" & Format(tarDate, "yyMMdd")
        Dim Fn As String
        System.IO.Directory.CreateDirectory(tarDirectori & "\PDF")
        System.IO.Directory.CreateDirectory(tarDirectori & "\PDF\出力")
        ' Dir returns the first matching file name or an empty string, so Kill runs only when the
        ' folder holds a file whose name is longer than one character; Kill with no matching file
        ' raises an error.
        Fn = Dir(tarDirectori & "\PDF\出力\*.*")
        If Len(Fn) > 1 Then
            Kill(tarDirectori & "\PDF\出力\*.*")
        End If

        ' An existing day folder is reused; the message only informs, and the run continues.
        If Directory.Exists(strTarDate) Then
            MsgBox("認証ディレクトリが存在します。")
        Else
            System.IO.Directory.CreateDirectory(tarDirectori & "\" & Format(tarDate, "yyMMdd"))

        End If
        Fn = Dir(strTarget & "\pdfJra\*.*")
        If Len(Fn) > 1 Then
            Kill(strTarget & "\pdfJra\*.*")
        End If

        System.IO.Directory.CreateDirectory(tarDirectori & "\" & Format(tarDate, "yyMMdd") & "\SP")

        Dim iz As Long = 0

        Dim cts04 As New ADODB.Recordset
        Dim ct01 As New ADODB.Recordset
        ADO_dbOpen(1, F_appPath() & "\narbase.dat", "<DB_PASSWORD>")

        strSQL = "SELECT * FROM T_kaisai "
        strSQL = strSQL & "WHERE Year = '" & Format(tarDate, "yyyy") & "' AND MonthDay = '" & Format(tarDate, "MMdd") & "' "
        strSQL = strSQL & "ORDER BY JyoCD;"
        cts04.Open(strSQL, dbCon01, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        Dim strWk1(), strJyo, strFile, tempZyo02 As String
        Dim strJyo02(5) As String
        Dim Ryy As Integer
        ' A day with no meeting gets an empty list, so no venue is patrolled.
        ReDim strWk1(cts04.RecordCount)
        If cts04.RecordCount > 0 Then
            While cts04.EOF = False
                iz = iz + 1
                ' Entries start at index 1, so strWk1(0) stays unused and the venue loop runs from
                ' 1 to RecordCount.
                strWk1(iz) = F_convertJraCodeToName(cts04.Fields("JyoCD").Value)
                cts04.MoveNext()
            End While
        End If
        cts04.Close()
        dbCon01.Close()
        frm02Kanri.Close()

        strJyo = ""
        ' Title template. The date text is replaced by the day in M月d日 form plus the weekday from
        ' F_chengeYoubi, e.g. March 5 gives 3月5日 followed by the weekday. The venue text is
        ' replaced per venue, and the titles are joined into strJyo.
        strFile = "11月25日【JRA浦和競馬】 スピード指数入出走表＋馬別グラフ"
        strFile = Replace(strFile, "11月25日", Format(tarDate, "M月d日") & F_chengeYoubi(tarDate))

        For ix = 1 To UBound(strWk1)
            For ix02 = 1 To 12
                zyunkaiTousuu(ix02) = 0
            Next ix02
            Ryy = 0
            ' tempZyo02 is the two-character venue key given to F_nagoyaName; 名古屋 maps to 名古.
            If strWk1(ix) = "名古屋" Then
                tempZyo02 = "名古"
            Else
                tempZyo02 = Mid(strWk1(ix).Trim, 1, 2)
            End If
            strJyo = strJyo & vbCrLf & vbCrLf & Replace(strFile, "浦和", F_nagoyaName(tempZyo02))
            ' Clears the image output folder before this venue's races write their bacyu and graph
            ' files into it.
            Fn = Dir(tarDirectori & "\PDF\出力\*.*")
            If Len(Fn) > 1 Then
                Kill(tarDirectori & "\PDF\出力\*.*")
            End If

            For ix02 = 1 To 12
                iz = 0
                ' booZyunkai is True only around each race's read and output calls.
                booZyunkai = True

                ' A race that cannot be read is skipped. All 12 race numbers are still tried, so
                ' gaps in the numbering are allowed.
                If funRaceReadJRA(Mid(strWk1(ix).Trim, 1, 2), tarDate, ix02) = True Then
                    WebOut()
                    WebOutMoble()
                    db書込み()
                    outJpegBacyu(tarDirectori & "\PDF\出力\bacyu" & Format(ix02, "00") & ".jpg")
                    drawAllGraph02(tarDirectori & "\PDF\出力\graph" & Format(ix02, "00") & ".jpg", 1)
                    drawKobetuGraph(tarDirectori & "\" & Format(tarDate, "yyMMdd") & "\SP")

                    ' Races with more than nine runners get a second overall graph image with the
                    ' -2 suffix.
                    If R_tousuu > 9 Then
                        drawAllGraph02(tarDirectori & "\PDF\出力\graph" & Format(ix02, "00") & "-2.jpg", 2)
                    End If
                    ' After the loop, Ryy holds the highest race number of this venue that was read.
                    Ryy = ix02
                    zyunkaiTousuu(ix02) = R_tousuu
                End If
                booZyunkai = False
                tempZyo = R_zyo
            Next ix02
            ' Builds two PDFs for the venue, the first passing 1 and the second passing the last
            ' race number read. When only race 1 was read, both calls pass 1.
            If Ryy <> 0 Then
                pdfZyoCreat(tarDate, R_zyo, Ryy, ix, 1)
                pdfZyoCreat(tarDate, R_zyo, Ryy, ix, Ryy)
                ' Maps the venue to a Latin file prefix; a venue matching no case leaves FileCp as
                ' it was.
                Select Case R_zyo
                    Case "Ｊ札幌"
                        FileCp = "Jsaxtuporo"
                    Case "Ｊ函館"
                        FileCp = "Jhakodate"
                    Case "Ｊ福島"
                        FileCp = "Jhukusima"
                    Case "Ｊ新潟"
                        FileCp = "Jniigata"
                    Case "Ｊ東京"
                        FileCp = "Jtokyo"
                    Case "Ｊ中山"
                        FileCp = "Jnakayama"
                    Case "Ｊ中京"
                        FileCp = "Jcyuukyou"
                    Case "Ｊ京都"
                        FileCp = "Jkyoto"
                    Case "Ｊ阪神"
                        FileCp = "Jhansin"
                    Case "Ｊ小倉"
                        FileCp = "Jkokura"
                End Select

                ' Files in the day folder carry yyMMdd and the shop copies carry MMdd, e.g. Ｊ東京 on
                ' a day formatted 0315 copies Jtokyo plus yyMMdd .pdf to Jtokyo0315.pdf.
                strPdfFile = tarDirectori & "\" & Format(tarDate, "yyMMdd") & "\" & FileCp & Format(tarDate, "yyMMdd") & ".pdf"
                tarShop = strTarget & "\pdfJra\" & FileCp & Format(tarDate, "MMdd") & ".pdf"
                ' If the user cancels an error dialog, UICancelOption.DoNothing makes the copy
                ' return without an exception.
                My.Computer.FileSystem.CopyFile(strPdfFile, tarShop, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                strPdfFile = tarDirectori & "\" & Format(tarDate, "yyMMdd") & "\" & FileCp & Format(tarDate, "yyMMdd") & "-LastR.pdf"
                ' 1R だけ読めたとき（Ryy = 1）は pdfZyoCreat が二度とも "-LastR" の付かない名前で書く
                If Ryy = 1 Then strPdfFile = Replace(strPdfFile, "-LastR", "")
                tarShop = strTarget & "\pdfJra\" & FileCp & Format(tarDate, "MMdd") & "-LastR.pdf"
                My.Computer.FileSystem.CopyFile(strPdfFile, tarShop, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)

            End If


        Next ix

        ' Runs after all venues, so the index lists every race page written for the day.
        WebOutIndex()
        Dim strSource, strTarget02 As String
        strSource = tarDirectori & "\IconJRA.jpeg"
        strTarget02 = strTarget & "\pdfJra\IconJRA.jpeg"
        My.Computer.FileSystem.CopyFile(strSource, strTarget02, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)

        ' The joined titles, separated by blank lines, go to two text files.
        Dim sw01 As New StreamWriter(F_kanriDrive() & "\VB\Shop\TwitterZenba\ZenbaOut.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        sw01.WriteLine(strJyo)
        sw01.WriteLine()
        sw01.Close()
        sw01 = New StreamWriter(F_kanriDrive() & "\VB\Shop\pdfJra\ListZyo.txt", False, System.Text.Encoding.GetEncoding("UTF-8"))
        sw01.WriteLine(strJyo)
        sw01.WriteLine()
        sw01.Close()
        frm00Main.StatusLabel1.Text = "巡回を完了"

        If bookikan = False Then
            MsgBox("巡回を完了")
        End If
    End Sub
    ''' <summary>
    ''' Writes one T_Rana row per race, keyed by R_code: the row is updated if it exists and added
    ''' otherwise. taisyo becomes out when any runner from 1 to R_tousuu has a zero spAve(ix, 0) and
    ''' empty otherwise, and syougai overrides both. The six top-ranked horses from Zyuni are then
    ''' stored with their stats.
    ''' </summary>
    Private Sub db書込み()

        Dim cts01 As New ADODB.Recordset
        Dim ct01 As New ADODB.Recordset
        Dim cmd01 As New ADODB.Command

        Dim strSQL As String

        ADO_dbOpen(1, F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\DB\JraRana.mdb", "")
        strSQL = "SELECT * FROM T_Rana"
        strSQL = strSQL & " WHERE R_code = ?"
        cmd01.ActiveConnection = dbCon01
        cmd01.CommandText = strSQL
        ' R_code & "" turns Nothing into an empty string before it is bound.
        cmd01.Parameters.Append(cmd01.CreateParameter("R_code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, R_code & ""))
        cts01.Open(cmd01, , CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        Dim ix As Integer
        ' With no matching row, AddNew starts one; otherwise the current matched row is
        ' overwritten, so rerunning a day does not add a second row for the same race.
        If cts01.RecordCount = 0 Then
            cts01.AddNew()
        End If
        cts01.Fields("R_code").Value = R_code
        cts01.Fields("R_date").Value = R_date
        cts01.Fields("R_zyo").Value = R_zyo
        cts01.Fields("R_no").Value = R_no
        For ix = 1 To R_tousuu
            If spAve(ix, 0) = 0 Then
                cts01.Fields("taisyo").Value = "out"
                Exit For
            End If
        Next
        ' ix exceeds R_tousuu only when the loop ends without Exit For, e.g. R_tousuu 10 with no
        ' zero leaves ix at 11. With R_tousuu 0, ix is 1, so taisyo is cleared as well.
        If ix > R_tousuu Then
            cts01.Fields("taisyo").Value = ""
        End If
        If R_syougai = "syougai" Then
            cts01.Fields("taisyo").Value = "syougai"
        End If
        ' Zyuni(rank, 0) indexes the per-horse arrays as a horse number. U_cyaku(horse, 1) is the
        ' first past-run slot, the same slot WebOut shows first.
        For ix = 1 To 6
            cts01.Fields("R_ana" & ix).Value = Zyuni(ix, 0)
            cts01.Fields("sisuu" & ix).Value = anaSisuu(Zyuni(ix, 0))
            cts01.Fields("spMax" & ix).Value = spMax02(Zyuni(ix, 0), 0)
            cts01.Fields("zenCyaku" & ix).Value = U_cyaku(Zyuni(ix, 0), 1)

        Next ix
        cts01.Update()
        cts01.Close()
        dbCon01.Close()

    End Sub
    ''' <summary>
    ''' Writes through plain OleDb to Rana.mdb in tarDirectori. It counts the rows for R_code and
    ''' inserts one if there are none. It then sets taisyo, sets the R_ana columns one by one, and
    ''' sets them again together with winRitu and renRitu. OleDb binds ? placeholders by position,
    ''' so each parameter list must follow the order of ? in its statement.
    ''' </summary>
    Private Sub db書込みOLD()

        Dim cnn As New OleDb.OleDbConnection
        Dim cmd As New OleDb.OleDbCommand
        Dim ix As Integer
        Dim strSQL, outYN As String
        Dim i02 As Integer
        ' outYN stays Nothing when no named horse has a zero anaSisuu; the & "" below turns that
        ' into an empty string.
        For ix = 1 To 18
            If U_name(ix) <> "" Then
                If anaSisuu(ix) = 0 Then
                    outYN = "out"
                    Exit For
                End If
            End If
        Next ix
        '２．接続文字列の設定
        cnn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; " & _
                             "Data Source=" & tarDirectori & "\Rana.mdb" & _
                             ";Persist Security Info=True" & _
                             ";Jet OLEDB:Database Password="

        '３．Connectionオブジェクトとの関連付け
        cmd.Connection = cnn

        '４．データベース接続のためOPEN
        cnn.Open()

        '５．既存レコードがあるか
        strSQL = "SELECT COUNT(*) FROM T_Rana WHERE R_code = ?"
        cmd.CommandText = strSQL
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@R_code", R_code & "")
        i02 = cmd.ExecuteScalar
        '５）既存レコードがない場合、新規レコード追加ＳＱＬ文
        If i02 = 0 Then
            strSQL = "INSERT INTO T_Rana"
            strSQL = strSQL & "(R_code) VALUES(?)"
            ' The R_code parameter added for the COUNT query is still attached and fills the
            ' single ? of the INSERT.
            cmd.CommandText = strSQL
            cmd.ExecuteNonQuery()
        End If

        strSQL = "UPDATE T_Rana SET "
        strSQL = strSQL & "taisyo = ?"
        strSQL = strSQL & " WHERE R_code = ?;"
        cmd.CommandText = strSQL
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@taisyo", outYN & "")
        cmd.Parameters.AddWithValue("@R_code", R_code & "")
        cmd.ExecuteNonQuery()

        For ix = 1 To 5
            strSQL = "UPDATE T_Rana SET "
            ' Values are concatenated into the SQL text, so R_code is the only value bound as a
            ' parameter.
            strSQL = strSQL & "R_ana" & ix & " = " & Zyuni(ix, 0)
            strSQL = strSQL & " WHERE R_code = ?;"
            cmd.CommandText = strSQL
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@R_code", R_code & "")
            cmd.ExecuteNonQuery()
        Next ix

        strSQL = "UPDATE T_Rana SET "
        For ix = 1 To 5

            strSQL = strSQL & "R_ana" & ix & " = " & Zyuni(ix, 0) & ","
            strSQL = strSQL & "winRitu" & ix & " = " & winRitu(Zyuni(ix, 0)) & ","
            strSQL = strSQL & "renRitu" & ix & " = " & renRitu(Zyuni(ix, 0)) & ","

        Next ix
        ' Each pass appends three "column = value," pieces. Mid drops the final comma, e.g. "...
        ' renRitu5 = 0.3," becomes "... renRitu5 = 0.3", before the WHERE clause is added.
        strSQL = Mid(strSQL, 1, Len(strSQL) - 1) & " WHERE R_code = ?;"
        cmd.CommandText = strSQL
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@R_code", R_code & "")
        cmd.ExecuteNonQuery()

        'それぞれのコネクションの解放

        cnn.Close()
        cnn.Dispose()
    End Sub
    ''' <summary>
    ''' Builds one race's HTML table from the module race data. The page has a header with a link to
    ''' the next race, and a row for each named horse from 1 to 18, filled by replacing placeholder
    ''' words in the strMotto template. A note is added when any horse has a zero anaSisuu. The page
    ''' is written as Shift_JIS into the day folder, and one row is added to strIndex and
    ''' strIndex02.
    ''' </summary>
    Private Sub WebOut()


        Dim ix, ix02, fc As Long
        Dim strWk(18), strWk02(18) As String
        Dim sw01 As System.IO.StreamWriter
        Dim strSuisyo As String

        Dim strMotto As String

        ' Template row: the lower-case words (umaban, name, sisuu1, cyaku1 and so on) are
        ' placeholders that are replaced per horse.
        strMotto = "<TR><TD>umaban</TD><TD>chichi<BR><B><FONT color='#000099' size='+1'>name</FONT></B></TD>"
        strMotto = strMotto & "<TD>kisyu(hutan)<BR>seibetu<BR>kyakusitu</TD><TD bgcolor='#ffffb9'><B><FONT size='+1' color='#0000a0'>sirusi</FONT></B></TD>"
        strMotto = strMotto & "<TD>yosou<BR>kihon</TD><TD >zyo1 kyori1<BR>date1 rno1R<BR><B><FONT size='+1' color='#7d0000'>sisuu1</FONT></B><FONT color='#7d0000'>3f1</FONT><BR>cyaku1/tousuu1</TD>"
        strMotto = strMotto & "<TD>zyo2 kyori2<BR>date2 rno2R<BR><B><FONT size='+1' color='#000099'><FONT color='#7d0000'>sisuu2</FONT></FONT></B><FONT color='#7d0000'>3f2</FONT><BR>cyaku2/tousuu2</TD>"
        strMotto = strMotto & "<TD>zyo3 kyori3<BR>date3 rno3R<BR><B><FONT size='+1' color='#000099'><FONT color='#7d0000'>sisuu3</FONT></FONT></B><FONT color='#7d0000'>3f3</FONT><BR>cyaku3/tousuu3</TD>"
        strMotto = strMotto & "<TD>zyo4 kyori4<BR>date4 rno4R<BR><B><FONT size='+1' color='#000099'><FONT color='#7d0000'>sisuu4</FONT></FONT></B><FONT color='#7d0000'>3f4</FONT><BR>cyaku4/tousuu4</TD>"
        strMotto = strMotto & "<TD >zyo5 kyori5<BR>date5 rno5R<BR><B><FONT size='+1' color='#000099'><FONT color='#7d0000'>sisuu5</FONT></FONT></B><FONT color='#7d0000'>3f5</FONT><BR>cyaku5/tousuu5</TD></TR>"

        strWk(0) = "<HEAD><META http-equiv='Content-Type' content='text/html; charset=Shift_JIS'><BODY>"
        strWk(0) = strWk(0) & "<P><A href='***.html'>次のレースへ</A></P>"
        strWk(0) = strWk(0) & "<DIV align='left'><TABLE border='1' cellspacing='1' width='1000'><COL span='1' width='20'><COL span='1' width='150'><COL span='1' width='80'><COL span='2' width='20'><COL span='5' width='100'><CAPTION align='left'><B>"
        strWk(0) = strWk(0) & R_info & " " & R_name & "</B></CAPTION><TBODY>"
        ' The next-race link uses R_no + 1, e.g. race 11 links to the page ending -12R.html.
        strWk(0) = Replace(strWk(0), "***.html", "J" & F_convertZyoJRA(R_zyo) & "-" & Format(R_date, "MMdd") & "-" & Format(R_no + 1, "00") & "R.html")
        For ix = 1 To 18
            strWk(ix) = ""
            If U_name(ix) <> "" Then
                strWk(ix) = strMotto
                ' Each Replace changes every occurrence in the row, including inside text put
                ' there by an earlier Replace, so the order of these calls decides the result.
                strWk(ix) = Replace(strWk(ix), "kyakusitu", U_kyakusitu(ix, 0))
                strWk(ix) = Replace(strWk(ix), "umaban", ix)
                strWk(ix) = Replace(strWk(ix), "chichi", U_chichi(ix))
                strWk(ix) = Replace(strWk(ix), "name", U_name(ix))
                ' Only the first three characters of the jockey name are shown.
                strWk(ix) = Replace(strWk(ix), "kisyu", Mid(U_kisyu(ix, 0), 1, 3))
                strWk(ix) = Replace(strWk(ix), "hutan", U_hutan(ix, 0))
                strWk(ix) = Replace(strWk(ix), "seibetu", U_seirei(ix))
                strWk(ix) = Replace(strWk(ix), "sirusi", sirusi(ix))
                strWk(ix) = Replace(strWk(ix), "yosou", Format(anaSisuu(ix), "###"))
                strWk(ix) = Replace(strWk(ix), "kihon", Format(spAve(ix, 0), "###"))
                For ix02 = 1 To 5
                    ' Past runs 1 to 5; an empty venue marks a missing run, and that run's
                    ' placeholders are blanked instead.
                    If U_zyo(ix, ix02) <> "" Then

                        strWk(ix) = Replace(strWk(ix), "zyo" & ix02, U_zyo(ix, ix02))
                        ' U_siba 0 shows the bare distance; any other value puts 芝 in front of it.
                        If U_siba(ix, ix02) = 0 Then
                            strWk(ix) = Replace(strWk(ix), "kyori" & ix02, U_kyori(ix, ix02))
                        Else
                            strWk(ix) = Replace(strWk(ix), "kyori" & ix02, "芝" & U_kyori(ix, ix02))
                        End If
                        strWk(ix) = Replace(strWk(ix), "date" & ix02, Format(U_date(ix, ix02), "yy/MM/dd"))
                        strWk(ix) = Replace(strWk(ix), "rno" & ix02, U_rno(ix, ix02))
                        strWk(ix) = Replace(strWk(ix), "sisuu" & ix02, Format(U_sisuu(ix, ix02), "###"))
                        strWk(ix) = Replace(strWk(ix), "3f" & ix02, "上り" & Format(U_sisuu3f(ix, ix02), "###"))
                        strWk(ix) = Replace(strWk(ix), "sisuu" & ix02, U_cyaku(ix, ix02))
                        strWk(ix) = Replace(strWk(ix), "cyaku" & ix02, U_cyaku(ix, ix02))
                        strWk(ix) = Replace(strWk(ix), "tousuu" & ix02, U_tousuu(ix, ix02))
                    Else
                        strWk(ix) = Replace(strWk(ix), "zyo" & ix02, "")
                        strWk(ix) = Replace(strWk(ix), "kyori" & ix02, "")
                        strWk(ix) = Replace(strWk(ix), "date" & ix02, "")
                        ' These blanking patterns include the trailing R and the slash, so an
                        ' empty past run leaves no stray R or / in the cell.
                        strWk(ix) = Replace(strWk(ix), "rno" & ix02 & "R", "")
                        strWk(ix) = Replace(strWk(ix), "sisuu" & ix02, "")
                        strWk(ix) = Replace(strWk(ix), "3f" & ix02, "")
                        strWk(ix) = Replace(strWk(ix), "sisuu" & ix02, "")
                        strWk(ix) = Replace(strWk(ix), "cyaku" & ix02 & "/", "")
                        strWk(ix) = Replace(strWk(ix), "tousuu" & ix02, "")
                    End If

                Next ix02
            End If
        Next ix

        ' Index 0 is the header and rows for unnamed horses are empty strings, so this joins the
        ' header and the horse rows in horse-number order.
        For ix = 0 To 18

            strSuisyo = strSuisyo & strWk(ix)
        Next

        strSuisyo = strSuisyo & "</TBODY></TABLE></DIV>"
        For ix = 1 To 18
            If U_name(ix) <> "" Then
                If anaSisuu(ix) = 0 Then
                    strSuisyo = strSuisyo & "<P>（注意）未出走（15ヶ月以内）の馬がいます、予想印は参考です</P>"
                    Exit For
                End If
            End If
        Next
        strSuisyo = strSuisyo & "<P><A href='http://www.shisuu-yosou.example'>http://www.shisuu-yosou.example</A></P>"
        strSuisyo = strSuisyo & "</BODY>"

        fc = FreeFile()
        ' The name is J, the venue code, MMdd and the two-digit race number, e.g. race 5 gives J,
        ' the code, -MMdd-05R.html. The same name is the link target in the index and in the
        ' previous race's next-race link.
        Dim taget01 As String = "J" & F_convertZyoJRA(R_zyo) & "-" & Format(R_date, "MMdd") & "-" & Format(R_no, "00") & "R.html"
        ' Shift_JIS matches the charset declared in the page's meta tag.
        sw01 = New System.IO.StreamWriter(tarDirectori & "\" & Format(tarDate, "yyMMdd") & "\J" & F_convertZyoJRA(R_zyo) & "-" & Format(R_date, "MMdd") & "-" & Format(R_no, "00") & "R.html", False, System.Text.Encoding.GetEncoding("shift_jis"))

        sw01.WriteLine(strSuisyo)
        sw01.WriteLine()
        sw01.Close()

        Dim strURL As String
        strURL = "J" & F_convertZyoJRA(R_zyo) & "-" & Format(R_date, "MMdd") & "-" & Format(R_no, "00") & "R.html"
        ' inCount is increased before the write, so rows start at 1 and row 0 stays empty.
        inCount = inCount + 1
        ' 名古 is expanded to 名古屋 for the index heading.
        If R_zyo <> "名古" Then
            strIndex(inCount, 1) = R_zyo
        Else
            strIndex(inCount, 1) = "名古屋"
        End If

        strIndex(inCount, 0) = "<A href='" & taget01 & "' target='_blank'>" & taget01 & "</A><BR>" & vbCrLf
        strIndex02(inCount, 0) = "<A href='" & strURL & "' target='_blank'>" & taget01 & "</A><BR>" & vbCrLf
    End Sub
    ''' <summary>
    ''' Builds three index pages from the rows WebOut collected, grouping consecutive rows of the
    ''' same venue under one heading. strWk02, which adds a PDF link per venue, is written to
    ''' jraindex.html in the day folder.
    ''' </summary>
    Private Sub WebOutIndex()
        Dim strWk As String
        Dim strWk02 As String
        Dim strWk03 As String
        Dim strDigital As String
        Dim row As Long
        Dim sw01 As StreamWriter
        strWk = "<HTML><HEAD><META http-equiv='Content-Type' content='text/html; charset=Shift_JIS'>"
        strWk = strWk & "<META http-equiv='Content-Style-Type' content='text/css'><TITLE></TITLE></HEAD><BODY>"
        strWk = strWk & "<DIV><TABLE border='1'><TBODY><TR><TD>馬番</TD><TD>父<BR><FONT size='+1'color='#0000ff'><B>馬名</B></FONT></TD>"
        strWk = strWk & "<TD>騎手（負担）<BR>性齢</TD><TD><B>印</B></TD><TD><B>予想能力</B><BR>基本能力</TD><TD>場　距離<BR>年月日　レースNo<BR><FONT color='#990000'><B>指数</B></FONT>　上がり指数　着順/頭数</TD></TR></TBODY></TABLE></DIV>" & vbCrLf

        strWk02 = "<HTML><HEAD><META http-equiv='Content-Type' content='text/html; charset=Shift_JIS'>"
        strWk02 = strWk02 & "<META http-equiv='Content-Style-Type' content='text/css'><TITLE></TITLE></HEAD><BODY>"
        strWk02 = strWk02 & "<DIV><TABLE border='1'><TBODY><TR><TD>馬番</TD><TD>父<BR><FONT size='+1'color='#0000ff'><B>馬名</B></FONT></TD>"
        strWk02 = strWk02 & "<TD>騎手（負担）<BR>性齢</TD><TD><B>印</B></TD><TD><B>予想能力</B><BR>基本能力</TD><TD>場　距離<BR>年月日　レースNo<BR><FONT color='#990000'><B>指数</B></FONT>　上がり指数　着順/頭数</TD></TR></TBODY></TABLE></DIV>" & vbCrLf

        strWk03 = "<HTML><HEAD><META http-equiv='Content-Type' content='text/html; charset=Shift_JIS'>"
        strWk03 = strWk03 & "<META http-equiv='Content-Style-Type' content='text/css'><TITLE></TITLE></HEAD><BODY>"
        strWk03 = strWk03 & "<DIV><TABLE border='1'><TBODY><TR><TD>馬番</TD><TD>父<BR><FONT size='+1'color='#0000ff'><B>馬名</B></FONT></TD>"
        strWk03 = strWk03 & "<TD>騎手（負担）<BR>性齢</TD><TD><B>印</B></TD><TD><B>統一<BR>レーティング</B></TD><TD>場　距離<BR>年月日　レースNo<BR><FONT color='#990000'><B>指数</B></FONT>　上がり指数　着順/頭数</TD></TR></TBODY></TABLE></DIV>" & vbCrLf

        ' On weekend days the third page gets a link to jraindex.html; strYoubi is set by
        ' yosouZyunkai.
        If strYoubi = "（土）" Or strYoubi = "（日）" Then
            strWk03 = strWk03 & "<P><A href='jraindex.html'>JRAはこちらです</A></P>" & vbCrLf
        End If

        For row = 1 To inCount

            ' Row 0 is always empty, so the first row opens a group; after that, a heading appears
            ' whenever the venue changes from the previous row.
            If strIndex(row - 1, 1) <> strIndex(row, 1) Then
                Dim pdfFile As String
                Dim strPdfLink As String
                Dim strDirePDF As String = F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\"
                Select Case strIndex(row, 1)
                    Case "Ｊ札幌"
                        pdfFile = "Jsaxtuporo"
                    Case "Ｊ函館"
                        pdfFile = "Jhakodate"
                    Case "Ｊ福島"
                        pdfFile = "Jhukusima"
                    Case "Ｊ新潟"
                        pdfFile = "Jniigata"
                    Case "Ｊ東京"
                        pdfFile = "Jtokyo"
                    Case "Ｊ中山"
                        pdfFile = "Jnakayama"
                    Case "Ｊ中京"
                        pdfFile = "Jcyuukyou"
                    Case "Ｊ京都"
                        pdfFile = "Jkyoto"
                    Case "Ｊ阪神"
                        pdfFile = "Jhansin"
                    Case "Ｊ小倉"
                        pdfFile = "Jkokura"
                End Select
                ' The link name, the prefix plus R_date as yyMMdd, matches the PDF that
                ' yosouZyunkai copies from the same day folder, so the relative link resolves
                ' there.
                strPdfLink = pdfFile & Format(R_date, "yyMMdd") & ".pdf"
                strWk = strWk & "<P><B>" & strIndex(row, 1) & "競馬場<BR></B>" & vbCrLf
                strWk02 = strWk02 & "<P><B>" & strIndex(row, 1) & "<BR></B>" & vbCrLf
                strWk02 = strWk02 & "<A href='" & strPdfLink & "' target='_blank'><img src='../pdfdown.jpg' border='0' alt='出走表・グラフ出力のPDF' width='30' height='30'>グラフ付出走表PDFはこちらです</A><BR>" & vbCrLf
                strWk03 = strWk03 & "<P><B>" & strIndex(row, 1) & "<BR></B>" & vbCrLf
                strDigital = strDigital & strIndex(row, 1) & "競馬・"

            End If
            strWk = strWk & strIndex(row, 0) & vbCrLf
            strWk02 = strWk02 & strIndex02(row, 0) & vbCrLf
            strWk03 = strWk03 & strIndex02(row, 0) & vbCrLf

            ' Closes the group when the next row has a different venue. The empty row after the
            ' last one closes the final group, so inCount must stay below 200 to keep row + 1
            ' inside the array.
            If strIndex(row + 1, 1) <> strIndex(row, 1) Then
                strWk = strWk & "</P>" & vbCrLf
                strWk02 = strWk02 & "</P>" & vbCrLf
                strWk03 = strWk03 & "</P>" & vbCrLf
            End If
        Next

        strWk = strWk & "<P><A href='http://www.shisuu-yosou.example'>http://www.shisuu-yosou.example</A></P>"
        strWk = strWk & "</BODY></HTML>"
        strWk02 = strWk02 & "<P><A href='http://www.shisuu-yosou.example/yosou.html'>Web閲覧http://www.shisuu-yosou.example/yosou.html</A></P>"
        strWk02 = strWk02 & "</BODY></HTML>"

        strWk03 = strWk03 & "<P><A href='http://rating-board.example/'>統一レーティングhttp://rating-board.example/</A></P>"
        strWk03 = strWk03 & "</BODY></HTML>"
        ' Removes the trailing "・". With no rows there is nothing to remove.
        If strDigital <> "" Then strDigital = Left(strDigital, Len(strDigital) - 1)

        sw01 = New StreamWriter(tarDirectori & "\" & Format(tarDate, "yyMMdd") & "\jraindex.html", False, System.Text.Encoding.GetEncoding("shift_jis"))
        sw01.WriteLine(strWk02)
        sw01.WriteLine()
        sw01.Close()

    End Sub

    ''' <summary>
    ''' Compresses SourceFileName into TargetFileName by passing an a command line, with both paths
    ''' quoted, to the Unlha32.dll entry point. Any runtime error during the call jumps to L0 and
    ''' shows a message box.
    ''' </summary>
    Public Sub LhaPress(ByVal SourceFileName As String, ByVal TargetFileName As String, ByVal hWnd As Integer)
        'Unlaで圧縮する
        On Error GoTo L0

        Dim btnClick As Integer, Command As String, Output As String, strCmd As String, strOut As String

        btnClick = 0
        'コマンドライン文字列を作成する
        strCmd = "a"
        strOut = "-x1 -r2"
        Command = strCmd & " " & strOut & " " & ControlChars.Quote & TargetFileName & ControlChars.Quote & " " & ControlChars.Quote & SourceFileName & ControlChars.Quote

        ' Output is empty, and its length of 0 is passed as the buffer size, so no output text is
        ' requested.
        Output = ""
        '圧縮する

        Call Unlha(hWnd, Command, Output, Len(Output))
        On Error GoTo 0

        Exit Sub
L0:
        MsgBox("圧縮エラー")
        On Error GoTo 0
    End Sub

End Module
