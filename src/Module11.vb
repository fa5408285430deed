''' <summary>
''' Scores every entered horse from its past-run figures, then turns the scores into ranking marks
''' and win and place rates. subYosou runs the per-horse steps for horses 1 to R_tousuu first and
''' the race-wide steps after. The per-horse order matters: calSisuu02 fills U_sisuu02, which every
''' later average reads; the plain averages set the cut-offs the filtered averages use; the Tekisei
''' ratios divide by spAve02; and calAnaSisuu combines all of them. The race-wide steps compare
''' anaSisuu across horses, and cal_winRitu and cal_renRitu need the Zyuni ranking built by
''' calSirusi. Results go into shared arrays indexed by horse number, and history slot 0 is the
''' reference in the venue, distance and surface tests.
''' </summary>
Module Module11
    ''指数分析
    Dim tarKikan As Integer = 390 ''最大対象期間
    ''' <summary>
    ''' Shorter day window, used only for kinSpAve and kinSpAve02.
    ''' </summary>
    Dim tarSortKikan As Integer = 180 ''ソート対象期間
    ''' <summary>
    ''' A run is left out of a filtered average when its raw index is not above the base average
    ''' minus this margin, so with a base of 60 only runs above 30 count.
    ''' </summary>
    Dim miniSisuu As Single = 30 ''ソート指数とSP指数の差
    Dim miniSisuuRitu As Single = 0.2 ''ソート指数の割合
    ''' <summary>
    ''' Weights for Tekisei slots 1 to 6, refilled on every call of calAnaSisuu; slot 0 is never
    ''' read.
    ''' </summary>
    Dim tekiseiOmomi(6) As Single ''適正評価の重み
    ''' <summary>
    ''' Factor applied to a past figure when its surface differs from R_siba.
    ''' </summary>
    Dim sibadaHosei As Single = 0.8 ''芝ダート補正
    ''' <summary>
    ''' Day window for the three candidate maxima in calSpMax03.
    ''' </summary>
    Dim tarMidleKikan As Integer = 150 ''参照期間
    ''' <summary>
    ''' Expects the horse arrays, R_tousuu, R_date and R_siba to be loaded; the per-horse loop must
    ''' finish for every horse before the race-wide steps run.
    ''' </summary>
    Public Sub subYosou()
        Dim i As Integer

        For i = 1 To R_tousuu
            Call calSisuu02(i)
            ' calSpAve must come before calSpAve02 and the Tekisei methods, which use spAve(i,0)
            ' minus miniSisuu as their cut-off.
            Call calSpAve(i)
            Call calSpAve02(i)
            Call calSpMax(i)
            Call calSpMax02(i)
            Call calSpMax03(i)
            ' kinSpAve must exist before calKinSpAve02 and calZen5SpAve02 use it as their cut-off
            ' base.
            Call calKinSpAve(i)
            Call calKinSpAve02(i)
            Call calZen5SpAve02(i)
            Call TekiseiKyori(i)
            Call TekiseiZyo(i)
            Call TekiseiWaku(i)
            Call TekiseiBaba(i)
            Call TekiseiKinsou(i)
            Call TekiseiZen5sou(i)
            Call calAnaSisuu(i)
            Call cal_anaTaisen(i)
        Next

        Call calSirusi()
        Call cal_lngOrigin()
        Call calBaseSisuu()
        Call cal_winRitu()
        Call cal_renRitu()
    End Sub
    ''' <summary>
    ''' Builds U_sisuu02 for each past run. When both figures are nonzero and the run is before
    ''' R_date, a higher U_sisuu3f is blended in at 30 percent: 50 and 60 give 35 + 18 = 53, while a
    ''' lower U_sisuu3f is ignored. A run on a different surface is then scaled by sibadaHosei, so
    ''' 53 becomes 42.4.
    ''' </summary>
    Private Sub calSisuu02(ByVal tarNo As Integer)
        Dim i As Integer
        For i = 1 To lngMaxRireki
            If Not U_sisuu(tarNo, i) = 0 And Not U_sisuu3f(tarNo, i) = 0 And U_date(tarNo, i) < R_date Then
                If U_sisuu3f(tarNo, i) > U_sisuu(tarNo, i) Then
                    U_sisuu02(tarNo, i) = U_sisuu(tarNo, i) * 0.7 + U_sisuu3f(tarNo, i) * 0.3
                Else
                    U_sisuu02(tarNo, i) = U_sisuu(tarNo, i)
                End If
            Else
                ' A run on or after R_date, or one missing either figure, keeps the raw U_sisuu,
                ' which the surface test below can still scale.
                U_sisuu02(tarNo, i) = U_sisuu(tarNo, i)
            End If
            If Not U_sisuu02(tarNo, i) = 0 And Not R_siba = U_siba(tarNo, i) Then
                U_sisuu02(tarNo, i) = U_sisuu02(tarNo, i) * sibadaHosei
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mean of U_sisuu02 over runs before R_date with a nonzero raw U_sisuu; column 0 holds the
    ''' mean and column 1 the run count. With no qualifying run, both columns keep whatever they
    ''' held before.
    ''' </summary>
    Private Sub calSpAve(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            ' DateDiff counts whole days from the run to R_date, so a run 389 days back counts and
            ' one 390 days back does not.
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And Not U_sisuu(tarNo, i) = 0 And U_date(tarNo, i) < R_date Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            spAve(tarNo, 0) = spSum / counter
            spAve(tarNo, 1) = counter
        End If
    End Sub
    ''' <summary>
    ''' Works like calSpAve over the shorter tarSortKikan window and fills kinSpAve.
    ''' </summary>
    Private Sub calKinSpAve(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarSortKikan And Not U_sisuu(tarNo, i) = 0 And U_date(tarNo, i) < R_date Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            kinSpAve(tarNo, 0) = spSum / counter
            kinSpAve(tarNo, 1) = counter
        End If
    End Sub
    ''' <summary>
    ''' Repeats calSpAve but drops weak runs: the raw U_sisuu must exceed spAve(tarNo,0) minus
    ''' miniSisuu, so calSpAve has to run first. The test reads the raw figure, while the sum uses
    ''' U_sisuu02.
    ''' </summary>
    Private Sub calSpAve02(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And Not U_sisuu(tarNo, i) = 0 And U_date(tarNo, i) < R_date And U_sisuu(tarNo, i) > spAve(tarNo, 0) - miniSisuu Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            spAve02(tarNo, 0) = spSum / counter
            spAve02(tarNo, 1) = counter
        End If
    End Sub
    ''' <summary>
    ''' Filtered version of calKinSpAve, built the same way as calSpAve02 but with kinSpAve as the
    ''' base.
    ''' </summary>
    Private Sub calKinSpAve02(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarSortKikan And Not U_sisuu(tarNo, i) = 0 And U_date(tarNo, i) < R_date And U_sisuu(tarNo, i) > kinSpAve(tarNo, 0) - miniSisuu Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            kinSpAve02(tarNo, 0) = spSum / counter
            kinSpAve02(tarNo, 1) = counter
        End If
    End Sub
    ''' <summary>
    ''' Reads only history slots 1 to 5, with no day window and the kinSpAve cut-off. A skipped slot
    ''' is not replaced by a later one, so fewer than five runs may count.
    ''' </summary>
    Private Sub calZen5SpAve02(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To 5
            If Not U_sisuu(tarNo, i) = 0 And U_date(tarNo, i) < R_date And U_sisuu(tarNo, i) > kinSpAve(tarNo, 0) - miniSisuu Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            zen5SpAve02(tarNo, 0) = spSum / counter
            zen5SpAve02(tarNo, 1) = counter
        End If
    End Sub
    ''' <summary>
    ''' Highest U_sisuu02 in the window. Because sp starts at 0, only positive figures are taken,
    ''' and counter counts how often the running maximum rose rather than how many runs qualified:
    ''' figures 40, 55, 50 and 60 leave it at 3. With no positive figure, spMax is left unchanged.
    ''' </summary>
    Private Sub calSpMax(ByVal tarNo As Integer)
        Dim i As Integer
        Dim sp As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And Not U_sisuu(tarNo, i) = 0 And U_date(tarNo, i) < R_date Then
                If U_sisuu02(tarNo, i) > sp Then
                    counter = counter + 1
                    sp = U_sisuu02(tarNo, i)
                End If
            End If
        Next
        If counter > 0 Then
            spMax(tarNo, 0) = sp
            spMax(tarNo, 1) = counter
        End If
    End Sub
    ''' <summary>
    ''' Same maximum, restricted to runs whose U_zyo, U_kyori and U_siba all equal the horse's
    ''' slot-0 values.
    ''' </summary>
    Private Sub calSpMax02(ByVal tarNo As Integer)
        Dim i As Integer
        Dim sp As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And Not U_sisuu(tarNo, i) = 0 And U_zyo(tarNo, 0) = U_zyo(tarNo, i) And U_kyori(tarNo, 0) = U_kyori(tarNo, i) And U_siba(tarNo, 0) = U_siba(tarNo, i) And U_date(tarNo, i) < R_date Then
                If U_sisuu02(tarNo, i) > sp Then
                    counter = counter + 1
                    sp = U_sisuu02(tarNo, i)
                End If
            End If
        Next
        If counter > 0 Then
            spMax02(tarNo, 0) = sp
            spMax02(tarNo, 1) = counter
        End If
    End Sub
    ''' <summary>
    ''' Takes the best of three maxima within tarMidleKikan days, each discounted for a looser
    ''' match. Same venue and surface with distance within 100 counts at full value; same surface
    ''' with distance within 300 counts at 90 percent; any run counts at 80 percent. Raw maxima of
    ''' 60, 70 and 75 give 60, 63 and 60, so 63 and its counter are stored.
    ''' </summary>
    Private Sub calSpMax03(ByVal tarNo As Integer)
        Dim i As Integer
        Dim sp As Single
        Dim counter As Integer
        Dim jisuu(1) As Single
        Dim jisuu02(1) As Single
        Dim jisuu03(1) As Single

        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarMidleKikan And Not U_sisuu(tarNo, i) = 0 And U_zyo(tarNo, 0) = U_zyo(tarNo, i) And
                U_kyori(tarNo, 0) >= U_kyori(tarNo, i) - 100 And U_kyori(tarNo, 0) <= U_kyori(tarNo, i) + 100 And U_siba(tarNo, 0) = U_siba(tarNo, i) And U_date(tarNo, i) < R_date Then
                If U_sisuu02(tarNo, i) > sp Then
                    counter = counter + 1
                    sp = U_sisuu02(tarNo, i)
                End If
            End If
        Next
        If counter > 0 Then
            jisuu(0) = sp
            jisuu(1) = counter
        End If

        ' sp and counter must be reset between passes; otherwise the earlier maximum would block
        ' lower values in this pass.
        counter = 0
        sp = 0
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarMidleKikan And Not U_sisuu(tarNo, i) = 0 And
                U_kyori(tarNo, 0) >= U_kyori(tarNo, i) - 300 And U_kyori(tarNo, 0) <= U_kyori(tarNo, i) + 300 And U_siba(tarNo, 0) = U_siba(tarNo, i) And U_date(tarNo, i) < R_date Then
                If U_sisuu02(tarNo, i) > sp Then
                    counter = counter + 1
                    sp = U_sisuu02(tarNo, i)
                End If
            End If
        Next
        If counter > 0 Then
            jisuu02(0) = sp * 0.9
            jisuu02(1) = counter
        End If

        counter = 0
        sp = 0
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarMidleKikan And Not U_sisuu(tarNo, i) = 0 And U_date(tarNo, i) < R_date Then
                If U_sisuu02(tarNo, i) > sp Then
                    counter = counter + 1
                    sp = U_sisuu02(tarNo, i)
                End If
            End If
        Next
        If counter > 0 Then
            jisuu03(0) = sp * 0.8
            jisuu03(1) = counter
        End If

        ' When the first two candidates tie, the 90-percent one wins. The 80-percent candidate
        ' replaces the result only when strictly larger. If all three are 0 the stored value is 0,
        ' which calAnaSisuu skips.
        spMax03(tarNo, 0) = 0
        If jisuu(0) > jisuu02(0) Then
            spMax03(tarNo, 0) = jisuu(0)
            spMax03(tarNo, 1) = jisuu(1)
        Else
            spMax03(tarNo, 0) = jisuu02(0)
            spMax03(tarNo, 1) = jisuu02(1)
        End If

        If jisuu03(0) > spMax03(tarNo, 0) Then
            spMax03(tarNo, 0) = jisuu03(0)
            spMax03(tarNo, 1) = jisuu03(1)
        End If
    End Sub
    ''' <summary>
    ''' Tekisei slot 1 is the mean adjusted figure over runs at the slot-0 U_kyori and surface,
    ''' divided by spAve02, using the same spAve cut-off as calSpAve02. A value of 1 means no
    ''' difference from the horse's filtered average.
    ''' </summary>
    Private Sub TekiseiKyori(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And Not U_sisuu(tarNo, i) = 0 And U_sisuu(tarNo, i) > spAve(tarNo, 0) - miniSisuu And U_kyori(tarNo, 0) = U_kyori(tarNo, i) And U_siba(tarNo, 0) = U_siba(tarNo, i) And U_date(tarNo, i) < R_date Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            Tekisei(tarNo, 1) = spSum / counter / spAve02(tarNo, 0)
            ' With fewer than five runs the ratio is pulled toward 1 in proportion to the count: a
            ' ratio of 1.1 from two runs becomes 1 + 0.1 × 2 / 5 = 1.04.
            If counter < 5 Then
                Tekisei(tarNo, 1) = (Tekisei(tarNo, 1) - 1) * counter / 5 + 1
            End If
        Else
            ' With no matching run the value is the neutral 1, which leaves anaSisuu unchanged.
            Tekisei(tarNo, 1) = 1
        End If
    End Sub
    ''' <summary>
    ''' Slot 2 is built like TekiseiKyori but matches U_zyo instead of distance.
    ''' </summary>
    Private Sub TekiseiZyo(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And Not U_sisuu(tarNo, i) = 0 And U_sisuu(tarNo, i) > spAve(tarNo, 0) - miniSisuu And U_zyo(tarNo, 0) = U_zyo(tarNo, i) And U_siba(tarNo, 0) = U_siba(tarNo, i) And U_date(tarNo, i) < R_date Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            Tekisei(tarNo, 2) = spSum / counter / spAve02(tarNo, 0)
            If counter < 5 Then
                Tekisei(tarNo, 2) = (Tekisei(tarNo, 2) - 1) * counter / 5 + 1
            End If
        Else
            Tekisei(tarNo, 2) = 1
        End If
    End Sub
    ''' <summary>
    ''' Slot 3 matches U_waku.
    ''' </summary>
    Private Sub TekiseiWaku(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And Not U_sisuu(tarNo, i) = 0 And U_sisuu(tarNo, i) > spAve(tarNo, 0) - miniSisuu And U_waku(tarNo, 0) = U_waku(tarNo, i) And U_siba(tarNo, 0) = U_siba(tarNo, i) And U_date(tarNo, i) < R_date Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            Tekisei(tarNo, 3) = spSum / counter / spAve02(tarNo, 0)
            If counter < 5 Then
                Tekisei(tarNo, 3) = (Tekisei(tarNo, 3) - 1) * counter / 5 + 1
            End If
        Else
            Tekisei(tarNo, 3) = 1
        End If
    End Sub
    ''' <summary>
    ''' Slot 4 matches U_baba.
    ''' </summary>
    Private Sub TekiseiBaba(ByVal tarNo As Integer)
        Dim i As Integer
        Dim spSum As Single
        Dim counter As Integer
        For i = 1 To lngMaxRireki
            If DateDiff(DateInterval.Day, U_date(tarNo, i), R_date) < tarKikan And Not U_sisuu(tarNo, i) = 0 And U_sisuu(tarNo, i) > spAve(tarNo, 0) - miniSisuu And U_baba(tarNo, 0) = U_baba(tarNo, i) And U_siba(tarNo, 0) = U_siba(tarNo, i) And U_date(tarNo, i) < R_date Then
                counter = counter + 1
                spSum = spSum + U_sisuu02(tarNo, i)
            End If
        Next
        If counter > 0 Then
            Tekisei(tarNo, 4) = spSum / counter / spAve02(tarNo, 0)
            If counter < 5 Then
                Tekisei(tarNo, 4) = (Tekisei(tarNo, 4) - 1) * counter / 5 + 1
            End If
        Else
            Tekisei(tarNo, 4) = 1
        End If
    End Sub
    ''' <summary>
    ''' Slot 5 reuses kinSpAve02 instead of scanning runs, with the same pull toward 1 for fewer
    ''' than five runs.
    ''' </summary>
    Private Sub TekiseiKinsou(ByVal tarNo As Integer)
        If kinSpAve02(tarNo, 1) > 0 Then
            Tekisei(tarNo, 5) = kinSpAve02(tarNo, 0) / spAve02(tarNo, 0)
            If kinSpAve02(tarNo, 1) < 5 Then
                Tekisei(tarNo, 5) = (Tekisei(tarNo, 5) - 1) * kinSpAve02(tarNo, 1) / 5 + 1
            End If
        Else
            Tekisei(tarNo, 5) = 1
        End If
    End Sub
    ''' <summary>
    ''' Slot 6 does the same with zen5SpAve02.
    ''' </summary>
    Private Sub TekiseiZen5sou(ByVal tarNo As Integer)
        If zen5SpAve02(tarNo, 1) > 0 Then
            Tekisei(tarNo, 6) = zen5SpAve02(tarNo, 0) / spAve02(tarNo, 0)
            If zen5SpAve02(tarNo, 1) < 5 Then
                Tekisei(tarNo, 6) = (Tekisei(tarNo, 6) - 1) * zen5SpAve02(tarNo, 1) / 5 + 1
            End If
        Else
            Tekisei(tarNo, 6) = 1
        End If
    End Sub
    ''' <summary>
    ''' Builds the final score in steps whose order changes the outcome: scale spAve02 by the six
    ''' Tekisei factors, cap at spMax, pull toward spMax02, discount a long gap since the last run,
    ''' then blend with spMax03.
    ''' </summary>
    Private Sub calAnaSisuu(ByVal tarNo As Integer)
        Dim i As Integer
        Dim jisuu As Single
        '適性評価の重みづけ
        tekiseiOmomi(1) = 1 ''距離
        tekiseiOmomi(2) = 0.5 ''場所
        tekiseiOmomi(3) = 0.4 '' 枠順
        tekiseiOmomi(4) = 0.4 '' 馬場状態
        tekiseiOmomi(5) = 1 ''近走
        tekiseiOmomi(6) = 1 ''前５走
        anaSisuu(tarNo) = spAve02(tarNo, 0)
        For i = 1 To 6
            ' Each factor is damped by its weight: Tekisei 1.1 with weight 0.5 gives 1.05, and a
            ' factor of exactly 1 changes nothing.
            anaSisuu(tarNo) = anaSisuu(tarNo) * ((Tekisei(tarNo, i) - 1) * tekiseiOmomi(i) + 1)
        Next
        ' The cap keeps the score from passing the best figure in the long window.
        If anaSisuu(tarNo) > spMax(tarNo, 0) Then
            anaSisuu(tarNo) = spMax(tarNo, 0)
        End If
        ' A score below the best same-course figure moves 10 percent toward it when that maximum
        ' rose more than five times, otherwise 5 percent: 60 against 70 becomes 61 or 60.5.
        If anaSisuu(tarNo) < spMax02(tarNo, 0) Then
            If spMax02(tarNo, 1) > 5 Then
                anaSisuu(tarNo) = spMax02(tarNo, 0) * 0.1 + anaSisuu(tarNo) * 0.9
            Else
                anaSisuu(tarNo) = spMax02(tarNo, 0) * 0.05 + anaSisuu(tarNo) * 0.95
            End If
        End If

        ' Uses the days since history slot 1: over 180 gives 0.7, 91 to 180 gives 0.8, and every
        ' later case yields 1.
        Select Case DateDiff(DateInterval.Day, U_date(tarNo, 1), R_date)
            Case Is > 180
                jisuu = 0.7
            Case Is > 90
                jisuu = 0.8
            Case Is > 60
                jisuu = 1
            Case Is < 30
                jisuu = 1
            Case Else
                jisuu = 1
        End Select
        anaSisuu(tarNo) = anaSisuu(tarNo) * jisuu

        ' A nonzero spMax03 takes 60 percent of the weight: 60 and 70 give 24 + 42 = 66.
        If Not spMax03(tarNo, 0) = 0 Then
            anaSisuu(tarNo) = anaSisuu(tarNo) * 0.4 + spMax03(tarNo, 0) * 0.6
        End If
    End Sub
    
    ''' <summary>
    ''' Keeps a top-five table in Zyuni, with rows 1 to 5 holding the horse number in column 0 and
    ''' the score in column 1, then writes marks into sirusi. Errors are trapped only when booKanri
    ''' is False; otherwise they reach the caller.
    ''' </summary>
    Private Sub calSirusi()
        Dim i As Long
        Dim a As Long
        Dim sa As Single
        If booKanri = False Then
            On Error GoTo err_syori
        End If
        ' Setting the scores to -100 lets any score above -100 enter an empty row; row 0 is
        ' cleared but never ranked.
        For i = 0 To 5
            Zyuni(i, 0) = 0
            Zyuni(i, 1) = -100
        Next

        ' Scans slots 1 to 18 whatever R_tousuu is. U_no is not declared here, so the loop
        ' overwrites its shared value. Horses with no name or a score of exactly 0 are skipped.
        For U_no = 1 To 18
            If Not U_name(U_no) = "" And Not anaSisuu(U_no) = 0 Then
                sa = anaSisuu(U_no)
                ' The score goes into the first row it strictly beats, the lower rows shift down
                ' one, and the old fifth row drops out. On a tie, the lower horse number stays
                ' ahead.
                If sa > Zyuni(1, 1) Then
                    For a = 4 To 1 Step -1
                        Zyuni(a + 1, 0) = Zyuni(a, 0)
                        Zyuni(a + 1, 1) = Zyuni(a, 1)
                    Next
                    Zyuni(1, 0) = U_no
                    Zyuni(1, 1) = anaSisuu(U_no)
                ElseIf sa > Zyuni(2, 1) Then
                    For a = 4 To 2 Step -1
                        Zyuni(a + 1, 0) = Zyuni(a, 0)
                        Zyuni(a + 1, 1) = Zyuni(a, 1)
                    Next
                    Zyuni(2, 0) = U_no
                    Zyuni(2, 1) = anaSisuu(U_no)
                ElseIf sa > Zyuni(3, 1) Then
                    For a = 4 To 3 Step -1
                        Zyuni(a + 1, 0) = Zyuni(a, 0)
                        Zyuni(a + 1, 1) = Zyuni(a, 1)
                    Next
                    Zyuni(3, 0) = U_no
                    Zyuni(3, 1) = anaSisuu(U_no)
                ElseIf sa > Zyuni(4, 1) Then
                    For a = 4 To 4 Step -1
                        Zyuni(a + 1, 0) = Zyuni(a, 0)
                        Zyuni(a + 1, 1) = Zyuni(a, 1)
                    Next
                    Zyuni(4, 0) = U_no
                    Zyuni(4, 1) = anaSisuu(U_no)
                ElseIf sa > Zyuni(5, 1) Then
                    Zyuni(5, 0) = U_no
                    Zyuni(5, 1) = anaSisuu(U_no)
                End If
            End If
        Next

        For a = 1 To 5
            If Zyuni(a, 0) > 0 Then
                Select Case a
                    Case 1 : sirusi(Zyuni(a, 0)) = "◎"
                    Case 2 : sirusi(Zyuni(a, 0)) = "○"
                    Case 3 : sirusi(Zyuni(a, 0)) = "▲"
                    Case 4 : sirusi(Zyuni(a, 0)) = "△"
                    ' The fifth mark is given only when horse slot 11 has a name.
                    Case 5 : If Not U_name(11) = "" Then sirusi(Zyuni(a, 0)) = "×"
                End Select
            End If
        Next
        ' A normal exit must skip the handler; after an error the message is shown and any marks
        ' already written remain.
        On Error GoTo 0
        Exit Sub
err_syori:
        On Error GoTo 0
        MsgBox("指数の判定エラー(err-CB09)")
    End Sub

    ''' <summary>
    ''' Counts every horse's nonzero figures in the window and sets lngOrigin to 30 when more than
    ''' four exceed 100, or to -30 when more than four are below 0. The negative test runs second,
    ''' so it wins when both hold.
    ''' </summary>
    Private Sub cal_lngOrigin()
        Dim i As Integer
        Dim jisuu As Long, jisuu02 As Long, jisuu03 As Long
        If booKanri = False Then
            On Error GoTo err_syori
        End If
        lngOrigin = 0
        For U_no = 1 To R_tousuu
            For i = 1 To lngMaxRireki
                ' This compares dates directly instead of using DateDiff, so a run exactly
                ' tarKikan days back is excluded.
                If Not U_sisuu(U_no, i) = 0 And U_date(U_no, i) > R_date.AddDays(tarKikan * -1) Then
                    jisuu = jisuu + 1
                    Select Case U_sisuu(U_no, i)
                        Case Is > 100 : jisuu02 = jisuu02 + 1
                        Case Is < 0 : jisuu03 = jisuu03 + 1
                    End Select
                End If
            Next
        Next

        If jisuu > 0 Then
            If jisuu02 > 4 Then lngOrigin = 30
            If jisuu03 > 4 Then lngOrigin = -30
        Else
            lngOrigin = 0
        End If
        On Error GoTo 0
        Exit Sub
err_syori:
        On Error GoTo 0
        MsgBox("Error-modAC-2")
    End Sub
    ''' <summary>
    ''' Sets baseSisuu to the figure at the 18-percent point from the top of all raw figures from
    ''' the last 180 days, across every horse and including history slot 0. Counting and filling use
    ''' the same test, so the array size matches.
    ''' </summary>
    Private Sub calBaseSisuu()
        Dim i As Long, r As Long, b As Long, top As Long, mae As System.DateTime
        mae = R_date.AddDays(-180)
        Dim kazu As Long
        Dim sort() As Single
        Dim maxNo As Long, maxTi As Single

        ' This handler is set regardless of booKanri.
        On Error GoTo err_syori

        kazu = 0
        For U_no = 1 To R_tousuu
            For i = 0 To lngMaxRireki
                If Not U_sisuu(U_no, i) = 0 And U_date(U_no, i) > mae Then
                    kazu = kazu + 1
                End If
            Next
        Next

        ' ReDim sort(kazu) makes kazu + 1 elements, so the last one stays 0 and takes part in the
        ' sort.
        ReDim sort(kazu)
        kazu = 0
        For U_no = 1 To R_tousuu
            For i = 0 To lngMaxRireki
                If Not U_sisuu(U_no, i) = 0 And U_date(U_no, i) > mae Then
                    sort(kazu) = U_sisuu(U_no, i)
                    kazu = kazu + 1
                End If
            Next
        Next

        ' Selection sort in descending order: each pass swaps the largest remaining value into
        ' position r.
        For r = 0 To kazu
            maxTi = -200
            For b = r To kazu
                If sort(b) > maxTi Then
                    maxNo = b
                    maxTi = sort(b)
                End If
            Next
            sort(maxNo) = sort(r)
            sort(r) = maxTi
        Next

        ' Assigning to a Long rounds: with 40 figures, 0.18 × 40 = 7.2 gives 7, so baseSisuu is
        ' the eighth-highest value.
        top = 0.18 * kazu

        baseSisuu = sort(top)

        On Error GoTo 0
        Exit Sub
err_syori:
        On Error GoTo 0
        MsgBox("平均指数の分析エラー(err-AC16)")
    End Sub

    ''' <summary>
    ''' Win rate from the gap to the top-ranked horse: 0.5 minus half the gap over 18, floored at 0.
    ''' A gap of 9 gives 0.25, and a gap of 18 or more gives 0. Needs the Zyuni table from
    ''' calSirusi.
    ''' </summary>
    Private Sub cal_winRitu()
        If booKanri = False Then
            On Error GoTo err_syori
        End If

        For U_no = 1 To 18
            If Not U_name(U_no) = "" And Not U_no = Zyuni(1, 0) Then
                winRitu(U_no) = 0.5 - (anaSisuu(Zyuni(1, 0)) - anaSisuu(U_no)) / 18 * 0.5
                If winRitu(U_no) < 0 Then winRitu(U_no) = 0
            End If
        Next
        ' The leader gets the complement of the runner-up: a runner-up 3 points behind has 0.5 −
        ' 3/36 ≈ 0.417, so the leader gets about 0.583.
        winRitu(Zyuni(1, 0)) = 1 - winRitu(Zyuni(2, 0))

        On Error GoTo 0
        Exit Sub
err_syori:
        On Error GoTo 0
        MsgBox("指数の判定エラー(err-CB10)")
    End Sub
    ''' <summary>
    ''' Uses the same formula measured from the second-ranked horse, leaving out the top two.
    ''' </summary>
    Private Sub cal_renRitu()
        If booKanri = False Then
            On Error GoTo err_syori
        End If

        For U_no = 1 To 18
            If Not U_name(U_no) = "" And Not U_no = Zyuni(1, 0) And Not U_no = Zyuni(2, 0) Then
                renRitu(U_no) = 0.5 - (anaSisuu(Zyuni(2, 0)) - anaSisuu(U_no)) / 18 * 0.5
                If renRitu(U_no) < 0 Then renRitu(U_no) = 0
            End If
        Next
        ' The second horse gets the complement of the third's renRitu, and the leader the
        ' complement of the third's winRitu, so cal_winRitu has to run first.
        renRitu(Zyuni(2, 0)) = 1 - renRitu(Zyuni(3, 0))
        renRitu(Zyuni(1, 0)) = 1 - winRitu(Zyuni(3, 0))

        On Error GoTo 0
        Exit Sub
err_syori:
        On Error GoTo 0
        MsgBox("指数の判定エラー(err-CB11)")
    End Sub
    ''' <summary>
    ''' Builds one horse's head-to-head record against each rival. For each of its nonzero runs in
    ''' the window, every other horse's history is searched for an entry with the same U_zyo, U_date
    ''' and U_rno, where both finish positions are above 0.
    ''' </summary>
    Private Sub cal_anaTaisen(ByVal tarNo As Integer)
        Dim i As Integer, i2 As Integer, tarDate As System.DateTime
        Dim rno As Integer, i3 As Integer
        If booKanri = False Then
            On Error GoTo err_syori
        End If

        tarDate = R_date.AddDays(tarKikan * -1)
        For i = 1 To lngMaxRireki
            If Not U_sisuu(tarNo, i) = 0 And U_date(tarNo, i) > tarDate Then
                For rno = 1 To R_tousuu
                    ' The horse's own history is skipped.
                    If tarNo = rno Then GoTo Line_rnoNext
                    For i2 = 1 To lngMaxRireki
                        If U_zyo(tarNo, i) = U_zyo(rno, i2) And U_date(tarNo, i) = U_date(rno, i2) And
                            U_rno(tarNo, i) = U_rno(rno, i2) And U_cyaku(tarNo, i) > 0 And U_cyaku(rno, i2) > 0 Then
                            Select Case U_cyaku(tarNo, i)
                                ' A lower U_cyaku counts in column 0 and a higher one in column 1;
                                ' equal positions count in neither.
                                Case Is < U_cyaku(rno, i2) : anaTaisen(tarNo, rno, 0) += 1
                                Case Is = U_cyaku(rno, i2)
                                Case Is > U_cyaku(rno, i2) : anaTaisen(tarNo, rno, 1) += 1
                            End Select
                            ' Only the first matching history entry per rival is used for each
                            ' run.
                            Exit For
                        End If
                    Next
Line_rnoNext:
                Next
            End If
        Next

        ' Column totals go into rival index 0. Nothing here clears anaTaisen, so a repeated call
        ' adds to the earlier counts and totals.
        For i3 = 1 To R_tousuu
            anaTaisen(tarNo, 0, 0) += anaTaisen(tarNo, i3, 0)
            anaTaisen(tarNo, 0, 1) += anaTaisen(tarNo, i3, 1)
        Next

        On Error GoTo 0
        Exit Sub
err_syori:
        On Error GoTo 0
        MsgBox("指数の分析エラー(err-AC13)")
    End Sub
End Module
