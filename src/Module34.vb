''' <summary>
''' Computes, for each entry from 1 to R_tousuu, several indexes from its past records and combines
''' them into anaSisuu, then ranks the entries and assigns marks. subYosouNew drives the order of
''' calls. calSpAve and calSisuu02 must run before calCorSisuu. calCorSisuu's result feeds
''' calAnaSisuu02, which together with calspMax02 yields anaSisuu. The methods pass results through
''' shared arrays indexed by entry number, and several arrays keep a result at index 0 and a count
''' at index 1. After the loop, calSirusiNew ranks anaSisuu, writeGridKensyou shows the intermediate
''' values in frm00Main.gridKensyou, and calBaseSisuu derives baseSisuu from recent U_sisuu across
''' all entries.
''' </summary>
Module Module34

    '基本 race更新後の後処理
    Private tarNo As Integer
    ''' <summary>
    ''' Day window used in calSpAve, calSpMax, calCorSisuu and cal_anaTaisen: a record counts only
    ''' if it is fewer than 390 days before R_date.
    ''' </summary>
    Private tarKikan As Integer = 390
    Private tarSortKikan As Integer = 90
    Private tarMidleKikan As Integer = 120
    Private miniSisuu As Single = 30
    Private miniSisuuRitu As Single = 0.2

    '展開、補正

    Private tekiseiOmomi(5) As Single

    ''' <summary>
    ''' Per-entry factor read from T_waku by calAnaSisuu02 and shown as a percentage in the grid; 0
    ''' means no matching row. Index 0 is unused because entries start at 1.
    ''' </summary>
    Private WakuKakeritu(18) As Single
    ''' <summary>
    ''' Per-entry recency factor set by calAnaSisuu02: 1 when the latest record is under 200 days
    ''' before R_date, otherwise 0.95.
    ''' </summary>
    Private KikanKakeritu(18) As Single


    '-------------------------------------------------------------------------------
    '   機能： 直前以外の新予想処理
    '   返数：なし
    '-------------------------------------------------------------------------------
    Public Sub subYosouNew()
        ' tarNo here is the module field, while each called method takes its own tarNo parameter,
        ' so the field only carries the loop position. The steps run per entry in a fixed order
        ' because each one reads what an earlier one stored.
        For tarNo = 1 To R_tousuu

            ' Refresh repaints the form at once, so the entry number appears while this loop is
            ' still running.
            frm00Main.StatusLabel1.Text = "予想中・・・" & CStr(tarNo)
            frm00Main.Refresh()

            ' 平均、最高指数の計算
            calSpAve(tarNo)

            'corSisuuの計算
            calSisuu02(tarNo)
            ' calCorSisuu reads U_sisuu02 from calSisuu02 and spAve from calSpAve, so both must
            ' run first.
            calCorSisuu(tarNo)

            '最高指数の計算
            calSpMax(tarNo)
            ' calAnaSisuu02 scales corSisuu(tarNo, 0), so calCorSisuu must already have set it.
            calAnaSisuu02(tarNo)
            calspMax02(tarNo)

            ' spMax02 stays -100 when calspMax02 found no record, so the blend applies only when a
            ' recent best exists and exceeds anaSisuu02. Example: anaSisuu02 70 and spMax02 80
            ' give 70*0.6 + 80*0.4 = 74; with spMax02 65, anaSisuu stays 70.
            If spMax02(tarNo, 0) > -100 And anaSisuu02(tarNo) < spMax02(tarNo, 0) Then
                anaSisuu(tarNo) = anaSisuu02(tarNo) * 0.6 + spMax02(tarNo, 0) * 0.4
            Else
                anaSisuu(tarNo) = anaSisuu02(tarNo)
            End If

            ' The adjustment is half the distance of U_hutan(tarNo, 0) from 55. A value of 57
            ' gives 55 - 57 = -2 and subtracts 1 from anaSisuu; a value of 51 adds 2.
            Dim chakubarai As Single
            chakubarai = 0
            ' 有利不利の修正
            chakubarai = 55 - U_hutan(tarNo, 0)
            anaSisuu(tarNo) = anaSisuu(tarNo) + chakubarai / 2

            ' 脚質の分析
            calKyakusitu(tarNo)

            ' anaSisuuの計算
            calAnaSisuuNew(tarNo)
            ' These three calls fill anaTaisen, U_zougen and U_kankaku and leave anaSisuu
            ' unchanged.
            cal_anaTaisen(tarNo)
            calTaizyuZougen(tarNo)
            calKankaku(tarNo)

        Next

        ' Ranking needs the anaSisuu of every entry, so it runs after the loop. writeGridKensyou
        ' then shows the marks it set.
        calSirusiNew()

        writeGridKensyou()
        calBaseSisuu()

    End Sub
    ''' <summary>
    ''' Stores in U_kankaku(tarNo, i) the day count from record i+1's date to record i's date, for
    ''' each pair where both records have a nonzero U_sisuu. The value 1000 marks a pair that lacks
    ''' one. The loop stops one short of lngMaxRireki because it reads i+1.
    ''' </summary>
    Private Sub calKankaku(ByVal tarNo As Integer)

        For i As Integer = 1 To lngMaxRireki - 1
            If U_sisuu(tarNo, i) <> 0 And U_sisuu(tarNo, i + 1) <> 0 Then
                U_kankaku(tarNo, i) = DateDiff(DateInterval.Day, U_date(tarNo, i + 1), U_date(tarNo, i))

            Else
                U_kankaku(tarNo, i) = 1000
            End If
        Next


    End Sub
    ''' <summary>
    ''' U_zougen(tarNo, i) is the U_taizyu of record i minus that of record i+1; for example, 480
    ''' and 474 give 6. When either value is 0, the marker 1000 is stored instead.
    ''' </summary>
    Private Sub calTaizyuZougen(ByVal tarNo As Integer)
        For i As Integer = 1 To lngMaxRireki - 1

            If U_taizyu(tarNo, i) <> 0 And U_taizyu(tarNo, i + 1) <> 0 Then
                U_zougen(tarNo, i) = U_taizyu(tarNo, i) - U_taizyu(tarNo, i + 1)
            Else
                U_zougen(tarNo, i) = 1000
            End If

        Next
    End Sub

    ''' <summary>
    ''' Scales corSisuu(tarNo, 0) by a recency factor. When T_waku has a row for this race's
    ''' conditions and the entry's group, it also scales by that row's factor.
    ''' </summary>
    Private Sub calAnaSisuu02(ByVal tarNo As Integer)
        Dim rs01 As ADODB.Recordset
        Dim rs02 As ADODB.Recordset
        Dim str01, str02 As String

        Dim waku As Single = 1
        Dim kikan As Single = 1
        Dim rirekiWaku As Integer

        Dim ikisakisei As String

        ' kikan is the day count from U_date(tarNo, 1) to R_date. Both lower branches give 1, so
        ' only a gap of 200 days or more changes the factor.
        kikan = DateDiff(DateInterval.Day, U_date(tarNo, 1), R_date)
        If kikan < 65 Then
            KikanKakeritu(tarNo) = 1
        ElseIf kikan < 200 Then
            KikanKakeritu(tarNo) = 1
        Else
            KikanKakeritu(tarNo) = 0.95
        End If

        ' U_waku values 1 and 2 map to group 0, 3 to 6 map to 1, and 7 and 8 map to 2. Any other
        ' value leaves rirekiWaku at its default of 0.
        Select Case U_waku(tarNo, 0)
            Case 1
                rirekiWaku = 0
            Case 2
                rirekiWaku = 0
            Case 3 To 6
                rirekiWaku = 1
            Case 7 To 8
                rirekiWaku = 2
        End Select

        rs01 = New ADODB.Recordset
        rs02 = New ADODB.Recordset

        ' The database is opened here and dbCon01 is closed below on every call, so each entry
        ' opens its own connection.
        ADO_dbOpen(1, F_appPath() & "\narbase.dat", "<db-password>")

        ' R_zyo is passed as a parameter, with Nothing becoming an empty string. R_kyori, R_siba
        ' and rirekiWaku are joined into the SQL text directly.
        str01 = "SELECT * FROM T_waku WHERE W_zyo = ?" & _
                 " And W_kyori = " & R_kyori & _
                 " AND W_sibaD = " & R_siba & _
                 " AND W_waku = " & rirekiWaku & ""
        Dim cmd01 As New ADODB.Command
        cmd01.ActiveConnection = dbCon01
        cmd01.CommandText = str01
        cmd01.Parameters.Append(cmd01.CreateParameter("W_zyo", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, If(R_zyo, "")))
        ' A static cursor lets RecordCount report the real row count; an ADO forward-only cursor
        ' would report -1.
        rs01.Open(cmd01, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


        ' Only the first matching row is read, and its factor is held within 0.9 to 1.1. With no
        ' row the factor is 0.
        WakuKakeritu(tarNo) = 0
        If rs01.RecordCount > 0 Then
            WakuKakeritu(tarNo) = rs01.Fields("W_kakeritu").Value
            If WakuKakeritu(tarNo) > 1.1 Then
                WakuKakeritu(tarNo) = 1.1
            End If
            If WakuKakeritu(tarNo) < 0.9 Then
                WakuKakeritu(tarNo) = 0.9
            End If
        End If

        rs01.Close()

        dbCon01.Close()

        ' A zero here means no row was found, so only the recency factor applies. Example:
        ' corSisuu 80 with factors 0.95 and 1.05 gives 80*0.95*1.05 = 79.8.
        If WakuKakeritu(tarNo) = 0 Then
            anaSisuu02(tarNo) = corSisuu(tarNo, 0) * KikanKakeritu(tarNo)
        Else
            anaSisuu02(tarNo) = corSisuu(tarNo, 0) * KikanKakeritu(tarNo) * WakuKakeritu(tarNo)
        End If


    End Sub

    ''' <summary>
    ''' Finds a best recent U_sisuu02 on the same surface (R_siba) at a similar distance and stores
    ''' it in spMax02(tarNo, 0), where -100 means none was found. spMax02(tarNo, 1) counts the
    ''' records that pass the 120-day test.
    ''' </summary>
    Private Sub calspMax02(ByVal tarNo As Integer)
        spMax02(tarNo, 0) = -100
        spMax02(tarNo, 1) = 0

        Dim spMax02Min As Single = -100
        Dim spMax02Max As Single = -100

        For i As Integer = 1 To lngMaxRireki
            ' Distances are compared in hundreds after Math.Round, which rounds halves to even. So
            ' 1650 becomes 16 and 1750 becomes 18, and the ±2 band around 1650 spans 14 to 18.
            If U_sisuu02(tarNo, i) <> 0 And _
                U_date(tarNo, i) < R_date And _
                DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < 120 And _
                R_siba = U_siba(tarNo, i) And _
                U_babasaHan(tarNo, i) = True Then

                If _
                    Math.Round(U_kyori(tarNo, i) / 100) >= Math.Round(R_kyori / 100) - 2 And _
                    Math.Round(U_kyori(tarNo, i) / 100) <= Math.Round(R_kyori / 100) + 2 Then

                    spMax02(tarNo, 1) = spMax02(tarNo, 1) + 1
                    ' Despite its name, spMax02Min holds the highest U_sisuu02 found in this
                    ' 120-day pass.
                    If U_sisuu02(tarNo, i) > spMax02Min Then
                        spMax02Min = U_sisuu02(tarNo, i)
                    End If
                End If
            End If
        Next

        ' 直前5走のマックス
        spMax02Max = -100
        ' Second pass: it checks records 1 to 5 only, with no day limit, and discounts each value
        ' to 95%.
        For i As Integer = 1 To 5
            If U_sisuu02(tarNo, i) <> 0 And _
                U_date(tarNo, i) < R_date And _
                R_siba = U_siba(tarNo, i) And _
                U_babasaHan(tarNo, i) = True Then

                If _
                    Math.Round(U_kyori(tarNo, i) / 100) >= Math.Round(R_kyori / 100) - 2 And _
                    Math.Round(U_kyori(tarNo, i) / 100) <= Math.Round(R_kyori / 100) + 2 Then

                    If U_sisuu02(tarNo, i) * 0.95 > spMax02Max Then
                        spMax02Max = U_sisuu02(tarNo, i) * 0.95
                    End If
                End If
            End If
        Next

        ' Only when the first five records give nothing in the ±2 band is the band widened to ±4,
        ' with a 90% discount.
        If spMax02Max = -100 Then
            For i As Integer = 1 To 5
                If U_sisuu02(tarNo, i) <> 0 And _
                    U_date(tarNo, i) < R_date And _
                    R_siba = U_siba(tarNo, i) And _
                    U_babasaHan(tarNo, i) = True Then

                    If _
                        Math.Round(U_kyori(tarNo, i) / 100) >= Math.Round(R_kyori / 100) - 4 And _
                        Math.Round(U_kyori(tarNo, i) / 100) <= Math.Round(R_kyori / 100) + 4 Then

                        If U_sisuu02(tarNo, i) * 0.9 > spMax02Max Then
                            spMax02Max = U_sisuu02(tarNo, i) * 0.9
                        End If
                    End If
                End If
            Next
        End If


        ' The larger result of the two passes wins. Example: a 120-day best of 78 against a recent
        ' 84*0.95 = 79.8 gives 79.8. If neither pass found a record, the result stays -100.
        If spMax02Max >= spMax02Min Then
            spMax02(tarNo, 0) = spMax02Max
        Else
            spMax02(tarNo, 0) = spMax02Min

        End If


    End Sub
    '-------------------------------------------------------------------------------
    '   機能：　条件付きcor指数の計算
    '   返数：なし
    '-------------------------------------------------------------------------------
    Private Sub calCorSisuu(ByVal tarNo As Integer)


        ' Builds a weighted mean of U_sisuu02 over records fewer than tarKikan days old. The
        ' weight kaisu rises for a matching surface, venue and rounded distance, and for more
        ' recent dates.
        Dim ss As Single = 0
        Dim xx As Single = 0
        Dim ou, hantei As String

        Dim K3, K4, K5, K6 As String
        Dim kikanW As Single

        Dim kyori100 As Double
        Dim sibaHantei As Single
        Dim kaisu As Integer

        kikanW = 1


        ' hantei is "L" when R_zyo is one of the three listed venues, otherwise "R". A past record
        ' at a different venue scores higher when it falls in the same group as R_zyo.
        If R_zyo = "Ｊ東京" Or R_zyo = "Ｊ中京" Or R_zyo = "Ｊ新潟" Then
            hantei = "L"
        Else
            hantei = "R"
        End If


        ' This loop includes record 0, unlike calSpAve and calSpMax.
        For i As Integer = 0 To lngMaxRireki

            kaisu = 0

            If U_sisuu02(tarNo, i) <> 0 And _
                U_date(tarNo, i) < R_date And _
                DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And _
                U_babasaHan(tarNo, i) = True Then

                ' corSisuu(tarNo, 1) counts qualifying records on top of whatever it already held,
                ' and it guards the division below.
                corSisuu(tarNo, 1) = corSisuu(tarNo, 1) + 1

                ' Same surface: a same venue adds 5, a venue not starting with "Ｊ" adds 2, a venue
                ' in the same group adds 3, and any other adds 2. Distance then adds 10 when
                ' exact, 5 at ±1, 2 at ±2 and 1 when farther.
                If U_siba(tarNo, i) = R_siba Then
                    If U_zyo(tarNo, i) = R_zyo Then
                        kaisu = kaisu + 5
                    ElseIf Mid(U_zyo(tarNo, i), 1, 1) <> "Ｊ" Then
                        kaisu = kaisu + 2
                    Else
                        Select Case U_zyo(tarNo, i)
                            Case "Ｊ東京", "Ｊ中京", "Ｊ新潟"
                                If hantei = "L" Then
                                    kaisu = kaisu + 3
                                Else
                                    kaisu = kaisu + 2
                                End If
                            Case Else
                                If hantei = "R" Then
                                    kaisu = kaisu + 3
                                Else
                                    kaisu = kaisu + 2
                                End If
                        End Select
                    End If

                    kyori100 = Math.Round(U_kyori(tarNo, i) / 100)

                    If kyori100 = Math.Round(R_kyori / 100) Then
                        kaisu = kaisu + 10
                    ElseIf kyori100 = Math.Round(R_kyori / 100) - 1 Or kyori100 = Math.Round(R_kyori / 100) + 1 Then
                        kaisu = kaisu + 5
                    ElseIf kyori100 = Math.Round(R_kyori / 100) - 2 Or kyori100 = Math.Round(R_kyori / 100) + 2 Then
                        kaisu = kaisu + 2
                    Else
                        kaisu = kaisu + 1
                    End If
                Else
                    ' A different surface scores lower. The venue adds 2, 1, 2 or 1 by the same
                    ' tests, and distance adds 2 within ±1 and 1 otherwise, so such a record
                    ' weighs at least 2.
                    If U_zyo(tarNo, i) = R_zyo Then
                        kaisu = kaisu + 2
                    ElseIf Mid(U_zyo(tarNo, i), 1, 1) <> "Ｊ" Then
                        kaisu = kaisu + 1
                    Else
                        Select Case U_zyo(tarNo, i)
                            Case "Ｊ東京", "Ｊ中京", "Ｊ新潟"
                                If hantei = "L" Then
                                    kaisu = kaisu + 2
                                Else
                                    kaisu = kaisu + 1
                                End If
                            Case Else
                                If hantei = "R" Then
                                    kaisu = kaisu + 2
                                Else
                                    kaisu = kaisu + 1
                                End If
                        End Select
                    End If

                    kyori100 = Math.Round(U_kyori(tarNo, i) / 100)

                    If kyori100 = Math.Round(R_kyori / 100) Then
                        kaisu = kaisu + 2
                    ElseIf kyori100 = Math.Round(R_kyori / 100) - 1 Or kyori100 = Math.Round(R_kyori / 100) + 1 Then
                        kaisu = kaisu + 2
                    ElseIf kyori100 = Math.Round(R_kyori / 100) - 2 Or kyori100 = Math.Round(R_kyori / 100) + 2 Then
                        kaisu = kaisu + 1
                    Else
                        kaisu = kaisu + 1
                    End If
                End If

                kikanW = DateDiff(DateInterval.Day, U_date(tarNo, i), R_date)

                ' Recency multiplies the weight. Example: same surface and venue (5) at the same
                ' rounded distance (10) gives 15; a record 60 days before R_date then weighs 75,
                ' and one 150 days before weighs 30.
                If kikanW < 90 Then
                    kaisu = kaisu * 5
                ElseIf kikanW < 120 Then
                    kaisu = kaisu * 3
                ElseIf kikanW < 180 Then
                    kaisu = kaisu * 2
                Else
                    kaisu = kaisu * 1
                End If

                ' A record on another surface counts its value at 80%.
                If U_siba(tarNo, i) = R_siba Then
                    sibaHantei = 1
                Else
                    sibaHantei = 0.8
                End If

                ' Values more than 15 below spAve(tarNo, 0) are raised to spAve - 15 before
                ' weighting, which limits how far one low value pulls the mean down. Example:
                ' spAve 70 and U_sisuu02 40 count as 55.
                If U_sisuu02(tarNo, i) > spAve(tarNo, 0) - 15 Then
                    ss = ss + kaisu
                    xx = xx + U_sisuu02(tarNo, i) * sibaHantei * kaisu
                Else
                    ss = ss + kaisu
                    xx = xx + (spAve(tarNo, 0) - 15) * sibaHantei * kaisu
                End If


            End If

        Next

        ' Each qualifying record adds at least 2 to ss, so ss is positive whenever a record
        ' qualified in this call. With no qualifying record, corSisuu(tarNo, 0) keeps its previous
        ' value.
        If corSisuu(tarNo, 1) > 0 Then
            corSisuu(tarNo, 0) = xx / ss
        End If



    End Sub

    Private Sub calAnaSisuuNew(ByVal tarNo As Integer)


    End Sub

    '-------------------------------------------------------------------------------
    '   機能：　脚質の分析
    '   返数：なし
    '-------------------------------------------------------------------------------
    Private Sub calKyakusitu(ByVal tarNo As Integer)


        ' Classifies each past record as "逃", "先", "差" or "追" from its U_tuka values, picks a main
        ' class for U_kyakusitu(tarNo, 0), and sets senkoSisuu(tarNo) from U_sisuu weighted by
        ' class.
        Dim nige As Integer
        Dim senko As Integer
        Dim sasi As Integer
        Dim oikomi As Integer
        Dim nige4 As Integer
        Dim senko4 As Integer
        Dim sasi4 As Integer
        Dim oikomi4 As Integer
        Dim cyaku As Integer
        Dim cyakuKaisu As Integer
        Dim cyakuave As Single

        ' When booKanri is False, any run-time error jumps to defErr and shows a message instead
        ' of stopping the program.
        If Not (booKanri) Then
            On Error GoTo defErr
        End If


        For i As Integer = 1 To lngMaxRireki
            If U_zyo(tarNo, i) <> "" Then

                cyakuKaisu = 0
                cyaku = 0

                ' Only positive U_tuka values are averaged, and the class is re-decided after each
                ' one. So when both values are positive, the stored class reflects their average.
                ' A record with no positive value keeps its earlier class.
                For i2 As Integer = 1 To 2
                    If U_tuka(tarNo, i2, i) > 0 Then
                        cyaku = cyaku + U_tuka(tarNo, i2, i)
                        cyakuKaisu = cyakuKaisu + 1
                    End If

                    If cyakuKaisu > 0 Then
                        cyakuave = cyaku / cyakuKaisu

                        ' The bounds scale with field size. With R_tousuu 18, (18 - 2) / 4 = 4
                        ' gives bounds of 8.8 and 14.8, so an average of 5 is "先" and 10 is "差".
                        ' An average below 2 is always "逃".
                        Select Case cyakuave
                            Case Is < 2
                                U_kyakusitu(tarNo, i) = "逃"
                            Case Is < ((R_tousuu - 2) / 4 * 2.2)
                                U_kyakusitu(tarNo, i) = "先"
                            Case Is < ((R_tousuu - 2) / 4 * 3.7)
                                U_kyakusitu(tarNo, i) = "差"
                            Case Else
                                U_kyakusitu(tarNo, i) = "追"
                        End Select
                    End If
                Next
            End If
        Next

        ' Counts classes over records dated within 13 months before R_date, and separately over
        ' those records whose U_cyaku is below 3.
        For i As Integer = 1 To lngMaxRireki
            If U_zyo(tarNo, i) <> "" And _
                R_date.AddMonths(-13) < U_date(tarNo, i) Then

                Select Case U_kyakusitu(tarNo, i)
                    Case "逃"
                        nige = nige + 1
                    Case "先"
                        senko = senko + 1
                    Case "差"
                        sasi = sasi + 1
                    Case "追"
                        oikomi = oikomi + 1
                End Select

                If U_cyaku(tarNo, i) < 3 Then
                    Select Case U_kyakusitu(tarNo, i)
                        Case "逃"
                            nige4 = nige4 + 1
                        Case "先"
                            senko4 = senko4 + 1
                        Case "差"
                            sasi4 = sasi4 + 1
                        Case "追"
                            oikomi4 = oikomi4 + 1
                    End Select
                End If
            End If
        Next


        ' More than two records with U_cyaku below 3 are enough to choose from those alone;
        ' otherwise all recent records decide. Ties go to the earlier class in the order "逃", "先",
        ' "差", "追". With all counts at 0, "逃" is chosen and later cleared if no record qualifies.
        If nige4 + senko4 + sasi4 + oikomi4 > 2 Then
            If nige4 >= senko4 And nige4 >= sasi4 And nige4 >= oikomi4 Then
                U_kyakusitu(tarNo, 0) = "逃"
            ElseIf senko4 >= nige4 And senko4 >= sasi4 And senko4 >= oikomi4 Then
                U_kyakusitu(tarNo, 0) = "先"
            ElseIf sasi4 >= nige4 And sasi4 >= senko4 And sasi4 >= oikomi4 Then
                U_kyakusitu(tarNo, 0) = "差"
            ElseIf oikomi4 >= nige4 And oikomi4 >= senko4 And oikomi4 >= sasi4 Then
                U_kyakusitu(tarNo, 0) = "追"
            End If
        Else
            If nige >= senko And nige >= sasi And nige >= oikomi Then
                U_kyakusitu(tarNo, 0) = "逃"
            ElseIf senko >= nige And senko >= sasi And senko >= oikomi Then
                U_kyakusitu(tarNo, 0) = "先"
            ElseIf sasi >= nige And sasi >= senko And sasi >= oikomi Then
                U_kyakusitu(tarNo, 0) = "差"
            ElseIf oikomi >= nige And oikomi >= senko And oikomi >= sasi Then
                U_kyakusitu(tarNo, 0) = "追"
            End If
        End If

        Dim kaisu As Integer
        kaisu = 0
        ' senkoSisuu adds U_sisuu scaled by 4/4, 3/4, 2/4 or 1/4 by class, then divides by the
        ' record count, starting from the value it already held. Example: one "逃" at 80 and one
        ' "差" at 70 give (80 + 35) / 2 = 57.5.
        For j As Integer = 1 To lngMaxRireki
            If U_kyakusitu(tarNo, j) <> "" And _
                R_date.AddMonths(-13) < U_date(tarNo, j) Then

                kaisu = kaisu + 1
                Select Case U_kyakusitu(tarNo, j)
                    Case "逃"
                        senkoSisuu(tarNo) = senkoSisuu(tarNo) + _
                                            U_sisuu(tarNo, j) / 4 * 4
                    Case "先"
                        senkoSisuu(tarNo) = senkoSisuu(tarNo) + _
                                            U_sisuu(tarNo, j) / 4 * 3
                    Case "差"
                        senkoSisuu(tarNo) = senkoSisuu(tarNo) + _
                                            U_sisuu(tarNo, j) / 4 * 2
                    Case "追"
                        senkoSisuu(tarNo) = senkoSisuu(tarNo) + _
                                            U_sisuu(tarNo, j) / 4 * 1

                End Select
            End If
        Next

        ' With no record in the 13-month window, both the index and the main class are cleared.
        If kaisu > 0 Then
            senkoSisuu(tarNo) = senkoSisuu(tarNo) / kaisu
        Else
            senkoSisuu(tarNo) = 0
            U_kyakusitu(tarNo, 0) = ""
        End If

        Exit Sub
defErr:
        On Error GoTo 0
        MsgBox("Error-calKyakusitu")
        Exit Sub

    End Sub


    ''' <summary>
    ''' Blends U_sisuu with U_sisuu3f into U_sisuu02 for records dated before R_date where both
    ''' values are nonzero. Records that fail the test keep whatever U_sisuu02 already held.
    ''' </summary>
    Private Sub calSisuu02(ByVal tarNo As Integer)
        ' 補正指数の計算

        Dim kaisu As Single

        For i As Integer = 1 To lngMaxRireki
            If U_sisuu(tarNo, i) <> 0 And _
                U_sisuu3f(tarNo, i) <> 0 And _
                U_date(tarNo, i) < R_date And _
                U_babasaHan(tarNo, i) = True Then

                ' kaisu is the weight given to U_sisuu3f when it is the higher value: 0.5 when
                ' U_siba is 0, 0.7 otherwise.
                If U_siba(tarNo, i) = 0 Then
                    kaisu = 0.5
                Else
                    kaisu = 0.7
                End If

                ' Example with U_siba nonzero and U_sisuu 70: U_sisuu3f 80 gives 70*0.3 + 80*0.7 =
                ' 77, and U_sisuu3f 60 gives 70*0.7 + 60*0.3 = 67. With U_siba 0, a lower
                ' U_sisuu3f is ignored and 70 stays.
                If U_sisuu3f(tarNo, i) > U_sisuu(tarNo, i) Then
                    U_sisuu02(tarNo, i) = U_sisuu(tarNo, i) * (1 - kaisu) + U_sisuu3f(tarNo, i) * kaisu
                Else
                    If U_siba(tarNo, i) = 0 Then
                        U_sisuu02(tarNo, i) = U_sisuu(tarNo, i)
                    Else
                        U_sisuu02(tarNo, i) = U_sisuu(tarNo, i) * 0.7 + U_sisuu3f(tarNo, i) * 0.3
                    End If
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Stores the mean U_sisuu of records under tarKikan days before R_date in spAve(tarNo, 0) and
    ''' their count in spAve(tarNo, 1). With no such record, both keep their previous values.
    ''' calCorSisuu and calSirusiNew read spAve(tarNo, 0).
    ''' </summary>
    Private Sub calSpAve(ByVal tarNo As Integer)

        Dim spSisuuAve As Single
        Dim spSisuuKaisu As Integer

        For i As Integer = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And _
                U_sisuu(tarNo, i) <> 0 And _
                U_date(tarNo, i) < R_date And _
                U_babasaHan(tarNo, i) = True Then

                spSisuuKaisu = spSisuuKaisu + 1
                spSisuuAve = spSisuuAve + U_sisuu(tarNo, i)

            End If
        Next

        If spSisuuKaisu > 0 Then
            spAve(tarNo, 0) = spSisuuAve / spSisuuKaisu
            spAve(tarNo, 1) = spSisuuKaisu
        End If

    End Sub

    ''' <summary>
    ''' spMax(tarNo, 0) is the highest U_sisuu under the same filters as calSpAve. spMax(tarNo, 1)
    ''' counts how often the running maximum rose during the scan, not how many records qualified:
    ''' values 60, 75 and 70 give 2.
    ''' </summary>
    Private Sub calSpMax(ByVal tarNo As Integer)

        Dim spSisuuMax As Single = -100
        Dim spSisuuMax2 As Single = -100
        Dim spSisuuKaisu As Integer

        For i As Integer = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And _
                U_sisuu(tarNo, i) <> 0 And _
                U_date(tarNo, i) < R_date And _
                U_babasaHan(tarNo, i) = True Then

                If U_sisuu(tarNo, i) > spSisuuMax Then
                    spSisuuKaisu = spSisuuKaisu + 1
                    spSisuuMax = U_sisuu(tarNo, i)
                End If

            End If
        Next

        If spSisuuKaisu > 0 Then
            spMax(tarNo, 0) = spSisuuMax
            spMax(tarNo, 1) = spSisuuKaisu
        End If

    End Sub

    ''' <summary>
    ''' For each other entry, counts past races shared with tarNo. anaTaisen(tarNo, tar2, 0) rises
    ''' when tarNo had the lower U_cyaku, and (tarNo, tar2, 1) rises when it had the higher one;
    ''' equal values count for neither.
    ''' </summary>
    Public Sub cal_anaTaisen(ByVal tarNo As Integer)

        If Not (booKanri) Then
            On Error GoTo defErr
        End If

        Dim tarDate As Date = R_date.AddDays(tarKikan * -1)

        '比較対象の馬ループ
        For tarI As Integer = 1 To lngMaxRireki
            If U_sisuu(tarNo, tarI) <> 0 And _
                U_date(tarNo, tarI) > tarDate Then

                For tar2 As Integer = 1 To R_tousuu
                    If tarNo <> tar2 Then
                        '   比較先のループ
                        For tar2I As Integer = 1 To lngMaxRireki
                            ' A shared race is matched by U_zyo, U_date and U_rno, and both
                            ' U_cyaku values must be positive. Exit For takes the first matching
                            ' record of tar2 and moves to the next entry.
                            If U_zyo(tarNo, tarI) = U_zyo(tar2, tar2I) And _
                                U_date(tarNo, tarI) = U_date(tar2, tar2I) And _
                                U_rno(tarNo, tarI) = U_rno(tar2, tar2I) And _
                                U_cyaku(tarNo, tarI) > 0 And _
                                U_cyaku(tar2, tar2I) > 0 Then

                                Select Case U_cyaku(tarNo, tarI)
                                    Case Is < U_cyaku(tar2, tar2I)
                                        anaTaisen(tarNo, tar2, 0) = anaTaisen(tarNo, tar2, 0) + 1
                                    Case Is = U_cyaku(tar2, tar2I)

                                    Case Else
                                        anaTaisen(tarNo, tar2, 1) = anaTaisen(tarNo, tar2, 1) + 1
                                End Select
                                Exit For
                            End If
                        Next

                    End If

                Next
            End If
        Next

        ' Totals across all opponents are added to the values already held at index 0.
        For tar2 As Integer = 1 To R_tousuu
            anaTaisen(tarNo, 0, 0) = anaTaisen(tarNo, tar2, 0) + anaTaisen(tarNo, 0, 0)
            anaTaisen(tarNo, 0, 1) = anaTaisen(tarNo, tar2, 1) + anaTaisen(tarNo, 0, 1)
        Next

        On Error GoTo 0
        Exit Sub
defErr:
        On Error GoTo 0
        MsgBox("指数の分析エラー(err-AC13)")
        Exit Sub
    End Sub


    ''' <summary>
    ''' Keeps the seven highest anaSisuu values in Zyuni rows 1 to 7, with the entry number in
    ''' column 0 and the value in column 1, then assigns marks by rank.
    ''' </summary>
    Public Sub calSirusiNew()
        Dim i As Long

        If Not (booKanri) Then
            On Error GoTo defErr
        End If

        ' The value -100 marks an empty slot, so only an anaSisuu above -100 can be placed.
        For i = 0 To 7
            Zyuni(i, 0) = 0
            Zyuni(i, 1) = -100
        Next

        'ループ馬
        For U_no = 1 To 18
            ' U_no is declared outside this method; the loop covers entries 1 to 18 whatever
            ' R_tousuu is, and leaves U_no at 19. Entries with an empty U_name or an anaSisuu of 0
            ' are skipped.
            If U_name(U_no) <> "" And anaSisuu(U_no) <> 0 Then
                ' Insertion into a descending list: the value takes the first slot it beats, after
                ' lower slots shift down one and slot 7 drops off. The strict > keeps a tied value
                ' behind the one placed earlier. Example: slots 80, 75, 70 with a new 76 become
                ' 80, 76, 75, 70.
                Select Case anaSisuu(U_no)
                    Case Is > Zyuni(1, 1)
                        For i = 6 To 1 Step -1
                            Zyuni(i + 1, 0) = Zyuni(i, 0)
                            Zyuni(i + 1, 1) = Zyuni(i, 1)
                        Next
                        Zyuni(1, 0) = U_no
                        Zyuni(1, 1) = anaSisuu(U_no)
                    Case Is > Zyuni(2, 1)
                        For i = 6 To 2 Step -1
                            Zyuni(i + 1, 0) = Zyuni(i, 0)
                            Zyuni(i + 1, 1) = Zyuni(i, 1)
                        Next
                        Zyuni(2, 0) = U_no
                        Zyuni(2, 1) = anaSisuu(U_no)
                    Case Is > Zyuni(3, 1)
                        For i = 6 To 3 Step -1
                            Zyuni(i + 1, 0) = Zyuni(i, 0)
                            Zyuni(i + 1, 1) = Zyuni(i, 1)
                        Next
                        Zyuni(3, 0) = U_no
                        Zyuni(3, 1) = anaSisuu(U_no)
                    Case Is > Zyuni(4, 1)
                        For i = 6 To 4 Step -1
                            Zyuni(i + 1, 0) = Zyuni(i, 0)
                            Zyuni(i + 1, 1) = Zyuni(i, 1)
                        Next
                        Zyuni(4, 0) = U_no
                        Zyuni(4, 1) = anaSisuu(U_no)
                    Case Is > Zyuni(5, 1)
                        For i = 6 To 5 Step -1
                            Zyuni(i + 1, 0) = Zyuni(i, 0)
                            Zyuni(i + 1, 1) = Zyuni(i, 1)
                        Next
                        Zyuni(5, 0) = U_no
                        Zyuni(5, 1) = anaSisuu(U_no)
                    Case Is > Zyuni(6, 1)
                        For i = 6 To 6 Step -1
                            Zyuni(i + 1, 0) = Zyuni(i, 0)
                            Zyuni(i + 1, 1) = Zyuni(i, 1)
                        Next
                        Zyuni(6, 0) = U_no
                        Zyuni(6, 1) = anaSisuu(U_no)
                    Case Is > Zyuni(7, 1)
                        Zyuni(7, 0) = U_no
                        Zyuni(7, 1) = anaSisuu(U_no)
                End Select

            End If

        Next

        For i = 1 To 7
            ' An entry gets a mark only if its spAve(entry, 0) is nonzero. Ranks 1 to 4 are always
            ' marked; ranks 5, 6 and 7 are marked only when R_tousuu exceeds 7, 11 and 13.
            If spAve(Zyuni(i, 0), 0) <> 0 AndAlso Zyuni(i, 0) > 0 Then
                Select Case i
                    Case 1 : sirusi(Zyuni(i, 0)) = "◎"
                    Case 2 : sirusi(Zyuni(i, 0)) = "○"
                    Case 3 : sirusi(Zyuni(i, 0)) = "▲"
                    Case 4 : sirusi(Zyuni(i, 0)) = "△"
                    Case 5
                        If R_tousuu > 7 Then
                            sirusi(Zyuni(i, 0)) = "×"
                        End If
                    Case 6
                        If R_tousuu > 11 Then
                            sirusi(Zyuni(i, 0)) = "★"
                        End If
                    Case 7
                        If R_tousuu > 13 Then
                            sirusi(Zyuni(i, 0)) = "☆"
                        End If
                End Select
            End If
        Next

        On Error GoTo 0
        Exit Sub
defErr:
        On Error GoTo 0
        MsgBox("指数の判定エラー(err-CB09)")
        Exit Sub


    End Sub

    ''' <summary>
    ''' Fills frm00Main.gridKensyou with a header in row 0 and one row per entry: number, mark and
    ''' name, then the intermediate indexes in columns 3 to 10.
    ''' </summary>
    Private Sub writeGridKensyou()

        Dim i As Integer
        Dim j As Integer

        With frm00Main.gridKensyou
            .AllowUserToAddRows = False
            .ColumnCount = 11
            .RowCount = R_tousuu + 1

            For i = 0 To .ColumnCount - 1
                .Columns(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True
            Next

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .DefaultCellStyle.SelectionForeColor = Color.Blue
            .DefaultCellStyle.Font = New Font("MSゴシック", 8)
            .DefaultCellStyle.WrapMode = DataGridViewTriState.False
            .ReadOnly = True

        End With

        frm00Main.gridKensyou(3, 0).Value = "spAve"
        frm00Main.gridKensyou(4, 0).Value = "corSisuu"
        frm00Main.gridKensyou(5, 0).Value = "waku"
        frm00Main.gridKensyou(6, 0).Value = "kikan"

        frm00Main.gridKensyou(7, 0).Value = "anaSisuu02"
        frm00Main.gridKensyou(8, 0).Value = "spMax"
        frm00Main.gridKensyou(9, 0).Value = "spMax02"
        frm00Main.gridKensyou(10, 0).Value = "anaSisuu"

        For j = 1 To R_tousuu

            frm00Main.gridKensyou(0, j).Value = j

            frm00Main.gridKensyou(1, j).Value = sirusi(j)
            frm00Main.gridKensyou(2, j).Value = U_name(j)
            ' Format "###" shows 0 as an empty cell and drops decimals. "###%" multiplies by 100,
            ' so a KikanKakeritu of 0.95 shows as 95%.
            frm00Main.gridKensyou(3, j).Value = Format(spAve(j, 0), "###")
            frm00Main.gridKensyou(4, j).Value = Format(corSisuu(j, 0), "###")
            frm00Main.gridKensyou(5, j).Value = Format(WakuKakeritu(j), "###%")
            frm00Main.gridKensyou(6, j).Value = Format(KikanKakeritu(j), "###%")
            frm00Main.gridKensyou(7, j).Value = Format(anaSisuu02(j), "###")
            frm00Main.gridKensyou(8, j).Value = Format(spMax(j, 0), "###")
            frm00Main.gridKensyou(9, j).Value = Format(spMax02(j, 0), "###")
            frm00Main.gridKensyou(10, j).Value = Format(anaSisuu(j), "###")

        Next
        ' Mono does not apply the grid's AllCells column mode to text set later: the columns are sized once
        ' all text is set.
        frm00Main.gridKensyou.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    End Sub

    ''' <summary>
    ''' Takes every nonzero U_sisuu dated after R_date minus 180 days, across all entries and
    ''' records including record 0. It sorts them from high to low and stores the value 18% down the
    ''' list in baseSisuu.
    ''' </summary>
    Private Sub calBaseSisuu()

        ' The window here is 180 days.
        Dim tarDate As Date
        Dim i As Long
        Dim j As Long
        Dim max As Long
        Dim k As Long
        Dim sisuuKazu As Long

        Dim sisuuMax As Single

        tarDate = R_date.AddDays(-180)

        ' Unlike the other handlers here, this one is set whether or not booKanri is True.
        On Error GoTo defErr

        'ループ馬

        sisuuKazu = 0
        ' A first pass counts the matching values so the array can be sized, and the second pass
        ' fills it in the same order.
        For U_no = 1 To R_tousuu
            For i = 0 To lngMaxRireki
                If U_sisuu(U_no, i) <> 0 And _
                    U_date(U_no, i) > tarDate Then
                    sisuuKazu = sisuuKazu + 1
                End If
            Next
        Next

        ' The array has one slot more than the count; that extra slot stays 0 and is included in
        ' the sort below.
        Dim sisuuAll(sisuuKazu) As Single

        sisuuKazu = 0
        For U_no = 1 To R_tousuu
            For i = 0 To lngMaxRireki
                If U_sisuu(U_no, i) <> 0 And _
                    U_date(U_no, i) > tarDate Then
                    sisuuAll(sisuuKazu) = U_sisuu(U_no, i)
                    sisuuKazu = sisuuKazu + 1
                End If
            Next
        Next

        ' Selection sort, descending: each pass swaps the largest remaining value into position i.
        For i = 0 To sisuuKazu
            sisuuMax = -200
            For j = i To sisuuKazu
                If sisuuAll(j) > sisuuMax Then
                    max = j
                    sisuuMax = sisuuAll(j)
                End If
            Next
            sisuuAll(max) = sisuuAll(i)
            sisuuAll(i) = sisuuMax
        Next

        ' Assigning to a Long rounds halves to even: 50 values give index 9 (the tenth highest),
        ' and 25 values give 4.5, rounded to 4. With no values, index 0 holds the single 0 slot
        ' and baseSisuu becomes 0.
        k = 0.18 * sisuuKazu

        baseSisuu = sisuuAll(k)

        On Error GoTo 0
        Exit Sub
defErr:
        On Error GoTo 0
        MsgBox("平均指数の分析エラー(err-AC16)")
        Exit Sub


    End Sub


End Module
