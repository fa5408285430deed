' Computes speed and last-3F indices for every past run of every listed horse, then reloads the
' meeting view. funCalSpSisuu runs the steps in order. dbBabasa fills U_babasa and U_babasaHan
' from T_sisuu by date, course and surface. dbAveTime fills U_AveTime from T_avetime by distance,
' course group and surface. Only then does calSpSisuu combine those arrays with the parsed time,
' weight, distance and 3F arrays, all indexed over the same R_tousuu by lngMaxRireki grid.
Option Strict Off
Option Explicit On
Module Module10
	'==================================================================================================================================
    ' 出 力 : なし
    ' 機 能 : 基準タイムも用いた時の指数を計算する
	' 備 考 :
	'==================================================================================================================================
    Public Sub funCalSpSisuu()

        Dim i, j As Integer
        Dim tempStr As String

        frm00Main.StatusLabel1.Text = "指数の計算中・・・"
        frm00Main.Refresh()

        '過去の馬場差、基準タイムの読込
        Call dbBabasa()
        ' Both reads must finish first, because calSpSisuu adds U_babasa as is and skips any run
        ' whose U_AveTime is still zero.
        Call dbAveTime()

        '指数の計算
        Call calSpSisuu()

        '開催情報、競馬場情報の読込
        Call Module34.subYosouNew()

        frm00Main.StatusLabel1.Text = "読込完了"
        frm00Main.Refresh()


    End Sub

    '==================================================================================================================================
    ' 出 力 : なし
    ' 機 能 : 基準タイムも用いた時の指数を計算する
    ' 備 考 :
    '==================================================================================================================================
    Private Sub calSpSisuu()

        Dim i, j As Integer
        Dim hutanSa, tempHosei As Single
        Dim RoundSA As Long

        ' With zero track difference and weight 55, a run exactly at average scores 50+20 = 70 on
        ' the time index and 40+20 = 60 on the 3F index, before the course deduction.
        RoundSA = 20

        For i = 1 To R_tousuu
            For j = 1 To lngMaxRireki
                'タイム差
                If U_time(i, j) > 0 And U_AveTime(i, j) > 0 Then
                    ' Each unit of weight above 55 adds kyori/1500 points, e.g. 57 at 1500 adds 2;
                    ' lighter weights subtract.
                    hutanSa = U_hutan(i, j) - 55

                    ' Courses with the Ｊ prefix, which the parser adds when the course cell starts
                    ' with a digit, get no deduction; all others lose 15.6.
                    If Left(U_zyo(i, j), 1) = "Ｊ" Then
                        tempHosei = 0
                    Else
                        tempHosei = 15.6
                    End If

                    ' The time gap is normalised to 1500, the track difference is added, and the
                    ' sum is scaled by 10 around 50: average 90.0, time 89.0, distance 1500 and
                    ' babasa 0 give (1+0)*10+50 = 60, then 82 after adding 20 and 2 for weight 57.
                    U_sisuu(i, j) = ((U_AveTime(i, j) - U_time(i, j)) / U_kyori(i, j) * 1500 + U_babasa(i, j)) * 10 + 50
                    U_sisuu(i, j) = U_sisuu(i, j) + RoundSA + hutanSa * U_kyori(i, j) / 1500

                    ' Above 60 the deduction grows in proportion: 82 on a non-Ｊ course loses
                    ' 15.6*82/50 ≈ 25.58, leaving about 56.42; at 60 or below the flat 15.6
                    ' applies.
                    If U_sisuu(i, j) > 60 Then tempHosei = tempHosei * U_sisuu(i, j) / 50
                    U_sisuu(i, j) = U_sisuu(i, j) - tempHosei

                End If

                '上がり3ハロン
                If U_3f(i, j) > 0 And U_AveTime(i, j) > 0 Then
                    hutanSa = U_hutan(i, j) - 55

                    ' The average time is scaled by 600/kyori and compared with the 3F time, using
                    ' 0.4 of the track difference: average 90.0 over 1800 gives 30.0, so a 3F of
                    ' 29.5 yields 0.5/1800*1500*10+40 ≈ 44.17, then 64.17 after adding 20.
                    U_sisuu3f(i, j) = ((U_AveTime(i, j) * 600 / U_kyori(i, j) - U_3f(i, j)) / U_kyori(i, j) * 1500 + U_babasa(i, j) * 0.4) * 10 + 40
                    U_sisuu3f(i, j) = U_sisuu3f(i, j) + RoundSA + hutanSa * U_kyori(i, j) / 1500

                    ' The deduction is taken afresh, as in the time block above, and then scaled by
                    ' this index.
                    tempHosei = IIf(Left(U_zyo(i, j), 1) = "Ｊ", 0, 15.6)
                    If U_sisuu3f(i, j) > 60 Then tempHosei = tempHosei * U_sisuu3f(i, j) / 50
                    U_sisuu3f(i, j) = U_sisuu3f(i, j) - tempHosei
                End If

            Next j
        Next i

    End Sub


    '==================================================================================================================================
    'UMADATAテーブルからタイムを取得する
    '==================================================================================================================================
    Private Sub dbAveTime()
        Dim sectionAry(5) As Integer
        Dim cnt(2) As Integer
        Dim i, j, k, iZyo, sinkyu As Integer
        Dim strCom As String

        Dim temptime As Single

        Dim dbCon As ADODB.Connection
        Dim dbRec1 As ADODB.Recordset
        Dim dbRec2 As ADODB.Recordset

        dbRec1 = New ADODB.Recordset
        dbRec2 = New ADODB.Recordset

        '-----------------------------------------------------------------------
        'データベース
        '-----------------------------------------------------------------------
        ADO_dbOpen(1, F_appPath() & "\narbase.dat", "<password>")

        sinkyu = 1

        '-----------------------------------------------------------------------
        'データベース検索
        '-----------------------------------------------------------------------
        For i = 1 To R_tousuu
            For j = 1 To lngMaxRireki
                ' Only runs with a course code are looked up; a run with no match keeps its
                ' earlier U_AveTime.
                If U_zyo(i, j) <> "" Then

                    ' sinkyu picks the A_sin_kyu row set: 0 for Ｊ-prefixed courses, 1 for the
                    ' rest.
                    If Left(U_zyo(i, j), 1) = "Ｊ" Then
                        sinkyu = 0
                    Else
                        sinkyu = 1
                    End If

                    strCom = "SELECT * FROM T_avetime WHERE "

                    ' Single quotes in the converted course name are doubled so that the name fits
                    ' inside the SQL string literal.
                    strCom = strCom & "A_class = 'ave' AND " & _
                                "A_kyori = " & CStr(U_kyori(i, j)) & " AND " & _
                                "A_sin_kyu = " & CStr(sinkyu) & " AND " & _
                                "A_zyo = '" & Replace(F_convertZyoJRA(U_zyo(i, j)), "'", "''") & "' AND A_siba = " & CStr(U_siba(i, j))

                    ' A keyset cursor makes RecordCount report the real row count; a forward-only
                    ' cursor would return -1 and fail the check below.
                    dbRec1.Open(strCom, dbCon01, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

                    ' Only the first matching row's A_time is used.
                    If dbRec1.RecordCount > 0 Then
                        U_AveTime(i, j) = CSng(dbRec1.Fields("A_time").Value)
                    End If

                    ' The same recordset object serves every query, so it must be closed before
                    ' the next Open.
                    dbRec1.Close()
                End If

            Next j
        Next i

        dbCon01.Close()

    End Sub
    '==============================================================================
    'データベースから馬場差を取得する
    '==============================================================================
    Private Sub dbBabasa()

        Dim i, j As Integer

        Dim strComm As String
        Dim cnt(2) As Integer

        Dim dbCon As ADODB.Connection
        Dim dbRec1 As ADODB.Recordset
        Dim dbRec2 As ADODB.Recordset


        dbRec1 = New ADODB.Recordset
        dbRec2 = New ADODB.Recordset

        '-----------------------------------------------------------------------
        'データベース
        '-----------------------------------------------------------------------
        ADO_dbOpen(1, F_appPath() & "\narbase.dat", "<password>")

        '-----------------------------------------------------------------------
        'データベース検索
        '-----------------------------------------------------------------------
        For i = 1 To R_tousuu
            For j = 1 To lngMaxRireki

                If U_zyo(i, j) <> "" Then

                    ' The date goes between # marks as a Jet SQL date literal, formatted by CStr
                    ' in the current culture.
                    strComm = "SELECT * FROM T_sisuu WHERE " & _
                                "S_date = #" & CStr(U_date(i, j)) & "# AND " & _
                                "S_zyo = '" & Replace(F_convertZyoJRA(U_zyo(i, j)), "'", "''") & _
                                "' AND S_siba = " & CStr(U_siba(i, j))

                    dbRec1.Open(strComm, dbCon01, _
                                ADODB.CursorTypeEnum.adOpenKeyset, _
                                ADODB.LockTypeEnum.adLockOptimistic)

                    ' A stored value of exactly 0 counts as absent: U_babasaHan becomes False and
                    ' U_babasa keeps any earlier value.
                    If dbRec1.RecordCount > 0 AndAlso dbRec1.Fields("S_sisuu").Value <> 0 Then

                        U_babasa(i, j) = CSng(dbRec1.Fields("S_sisuu").Value)
                        U_babasaHan(i, j) = True

                    Else
                        U_babasaHan(i, j) = False
                    End If

                    dbRec1.Close()

                End If
            Next j
        Next i

        dbCon01.Close()

    End Sub
End Module
