' Downloads each listed horse's race-history page and parses its rows into per-run arrays indexed
' by horse and run number. readWebUma calls FunWebReadHtml with each horse's URL and then
' convertUma, which reads the row-and-cell grid strMotoTxt. The parser therefore relies on that
' grid holding the page just fetched. The date, course, surface, distance, weight, time and 3F
' values it stores feed the index calculation in Module10.
Option Explicit On
Option Strict Off
Module Module8
	'==================================================================================================================================
    ' 出 力 : なし
    ' 機 能 : 履歴は最初のHTML を読み込むだけで２頭目より履歴だけ読み込む
    ' 　　　   区切りは <TR> で行う
	' 備 考 :
	'==================================================================================================================================
    Public Function readWebUma() As Boolean
        Dim i As Integer

        ' When booKanri is True no handler is installed, so errors reach the caller instead of
        ' producing the message box.
        If booKanri = False Then
            On Error GoTo Error_hurd
        End If

        '馬一覧から履歴の取得
        For i = 1 To R_tousuu
            frm00Main.StatusLabel1.Text = "(" & CStr(i) & "/" & CStr(R_tousuu) & ")" & U_name(i) & "出走履歴の読込中"
            frm00Main.Refresh()

            FunWebReadHtml(U_url(i), 10, "euc-jp") 'インターネット接続

            Call convertUma(i)

            frm00Main.StatusLabel1.Text = "指数分析中・・・"
            frm00Main.Refresh()

        Next i

        On Error GoTo 0

        ' Returning here keeps the success path from falling into the error block.
        Return True

Error_hurd:
        On Error GoTo 0

        MsgBox("Error-ReadWeb-2")

        Return False

    End Function

    '==================================================================================================================================
    ' 出 力 : なし
    ' 機 能 :　インターネットから読込んだデータを分析する
    '==================================================================================================================================
    Private Sub convertUma(ByVal tarNo As Integer)
        Dim main_hole As Integer
        Dim main_end As Integer
        Dim main_hole_prev As Integer
        Dim main_end_prev As Integer
        Dim main_label As String

        Dim strSk As String
        Dim i As Integer
        Dim k As Integer
        Dim title_s As Integer
        Dim title_h As Integer

        Dim strTitle(4) As String
        Dim strTitleAllCount As Integer

        main_hole = 0
        main_end = 0

        ' Each history row starts with a link to /race/list/ followed by an eight-digit date; that
        ' marker finds the first row and ends the parse.
        main_label = "<tr><td><a href=" & Chr(34) & "/race/list/"

        'KEY のタイトル行を検出
        For i = 1 To 50
            ' Only the first 50 rows are searched; with no match title_h stays 0.
            main_hole = InStr(1, strMotoTxt(i, 0), main_label)
            If main_hole > 0 Then
                title_h = i
                Exit For
            End If
        Next i

        ' Run i+1 comes from row title_h+i, until a row lacks the marker or lngMaxRireki runs are
        ' stored.
        For i = 0 To lngMaxRireki - 1
            '主キーのタイトル行を検出
            main_hole = InStr(1, strMotoTxt(title_h + i, 0), main_label)

            If main_hole = 0 Then Exit For

            strSk = Mid(strMotoTxt(title_h + i, 0), main_hole + Len(main_label), 8)
            ' The yyyyMMdd digits are rewritten as yyyy/MM/dd so that CDate can parse them.
            strSk = Mid(strSk, 1, 4) & "/" & Mid(strSk, 5, 2) & "/" & Mid(strSk, 7, 2)

            U_date(tarNo, i + 1) = CDate(strSk)

            ' The cell in columns 1 to 5 that repeats the date becomes the anchor title_s, and
            ' every later field is read at a fixed offset from it; with no match title_s keeps the
            ' previous row's value.
            For k = 1 To 5
                If Format(U_date(tarNo, i + 1), "yyyy/MM/dd") = strMotoTxt(title_h + i, k) Then
                    title_s = k
                    Exit For
                End If
            Next k

            strSk = strMotoTxt(title_h + i, title_s + 1)
            ' A course cell starting with a digit becomes Ｊ plus its next two characters, which
            ' later drives the zero deduction and A_sin_kyu 0.
            If IsNumeric(Mid(strSk, 1, 1)) = True Then U_zyo(tarNo, i + 1) = "Ｊ" & Mid(strSk, 2, 2) Else U_zyo(tarNo, i + 1) = Mid(strSk, 1, 2)

            strSk = strMotoTxt(title_h + i, title_s + 3)
            ' Numeric fields are assigned only when the cell's first character is a digit;
            ' otherwise the array entry keeps its previous value.
            If IsNumeric(Mid(strSk, 1, 1)) = True Then U_rno(tarNo, i + 1) = CInt(strSk)

            U_rname(tarNo, i + 1) = strMotoTxt(title_h + i, title_s + 4)

            strSk = strMotoTxt(title_h + i, title_s + 6)
            If IsNumeric(Mid(strSk, 1, 1)) = True Then U_tousuu(tarNo, i + 1) = CInt(strSk)

            strSk = strMotoTxt(title_h + i, title_s + 7)
            If IsNumeric(Mid(strSk, 1, 1)) = True Then U_waku(tarNo, i + 1) = CInt(strSk)

            strSk = strMotoTxt(title_h + i, title_s + 8)
            If IsNumeric(Mid(strSk, 1, 1)) = True Then U_no02(tarNo, i + 1) = CInt(strSk)

            strSk = strMotoTxt(title_h + i, title_s + 10)
            If IsNumeric(Mid(strSk, 1, 1)) = True Then U_ninki(tarNo, i + 1) = CInt(strSk)

            strSk = strMotoTxt(title_h + i, title_s + 11)
            ' The finishing position needs the whole cell to be numeric.
            If IsNumeric(strSk) = True Then U_cyaku(tarNo, i + 1) = CInt(strSk)

            U_kisyu(tarNo, i + 1) = Mid(strMotoTxt(title_h + i, title_s + 12), 1, 3)

            strSk = strMotoTxt(title_h + i, title_s + 13)
            If IsNumeric(Mid(strSk, 1, 1)) = True Then U_hutan(tarNo, i + 1) = CSng(strSk)

            strSk = strMotoTxt(title_h + i, title_s + 14)

            ' Only the first character sets the surface: ダ gives 0, 芝 gives 1, and anything else
            ' leaves U_siba unchanged.
            Select Case Mid(strSk, 1, 1)
                Case "ダ"
                    U_siba(tarNo, i + 1) = 0
                Case "芝"
                    U_siba(tarNo, i + 1) = 1
            End Select

            strSk = strMotoTxt(title_h + i, title_s + 14)
            ' The distance is up to four digits after the surface character, e.g. 芝1600 gives
            ' 1600.
            If IsNumeric(Mid(strSk, 2, 1)) = True Then U_kyori(tarNo, i + 1) = CInt(Mid(strSk, 2, 4))

            strSk = strMotoTxt(title_h + i, title_s + 15)
            U_baba(tarNo, i + 1) = F_Convert_baba(strSk)

            strSk = strMotoTxt(title_h + i, title_s + 17)

            main_hole_prev = InStr(1, strSk, ":")
            main_end_prev = 0

            If main_hole_prev > 0 Then
                main_end_prev = InStr(main_hole_prev + 1, strSk, ".")
                If main_end_prev > 0 Then
                    ' Minutes:seconds.tenths, e.g. 1:35.2 gives 1*60 + 35 + 2/10 = 95.2.
                    U_time(tarNo, i + 1) = CSng((CInt(Mid(strSk, 1, main_hole_prev - 1)) * 60 + CInt(Mid(strSk, main_hole_prev + 1, main_end_prev - main_hole_prev))) + CInt(Mid(strSk, main_end_prev + 1, 5)) / 10)
                ElseIf IsNumeric(Mid(strSk, main_hole_prev + 1, 5)) = True Then
                    ' A colon with no dot reads as seconds:tenths, e.g. 59:8 gives 59.8.
                    U_time(tarNo, i + 1) = CSng(CInt(Mid(strSk, 1, main_hole_prev - 1)) + CInt(Mid(strSk, main_hole_prev + 1, 5)) / 10)
                Else
                    ' A time of 0 makes calSpSisuu skip the run.
                    U_time(tarNo, i + 1) = 0
                End If
            Else
                U_time(tarNo, i + 1) = 0
            End If

            strSk = strMotoTxt(title_h + i, title_s + 18)
            If IsNumeric(strSk) = True Then U_cyakusa(tarNo, i + 1) = CSng(strSk)

            ' Hyphen-separated corner positions fill U_tuka slots 1 to 4 in order, e.g. 3-3-2-1;
            ' the final piece takes up to four characters.
            strSk = strMotoTxt(title_h + i, title_s + 20)
            main_hole = 1
            For k = 1 To 4
                main_end = InStr(main_hole, strSk, "-")
                If main_end = 0 Then
                    If IsNumeric(Mid(strSk, main_hole, 2)) = True Then
                        U_tuka(tarNo, k, i + 1) = CInt(Mid(strSk, main_hole, 4))
                    End If
                    Exit For
                Else
                    If IsNumeric(Mid(strSk, main_hole, main_end - main_hole)) = True Then
                        U_tuka(tarNo, k, i + 1) = CInt(Mid(strSk, main_hole, main_end - main_hole))
                        main_hole = main_end + 1
                    End If
                End If
            Next k

            strSk = strMotoTxt(title_h + i, title_s + 22)
            If IsNumeric(strSk) = True Then U_3f(tarNo, i + 1) = CSng(strSk)

            strSk = strMotoTxt(title_h + i, title_s + 23)
            ' The body weight is the first three characters, so 480(+2) gives 480.
            If IsNumeric(Mid(strSk, 1, 3)) = True Then U_taizyu(tarNo, i + 1) = CInt(Mid(strSk, 1, 3))

        Next i

    End Sub

End Module
