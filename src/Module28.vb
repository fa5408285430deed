' Builds a yearly track-condition index for JRA races and ships it as a dated file. Race rows for
' the target year are copied from JraVanDB.mdb into T_Rdata. Each race then gets a representative
' time and a per-race index, which is that time minus a reference average. Those indices are
' averaged into one row per meeting day, venue and surface in T_sisuu, after which motofile.mdb is
' stamped and copied out. creatBabaFile runs the steps in a fixed order, and every step shares the
' module-level recordsets, SQL string and target year, reusing ADO_dbOpen slots 1 and 2 and
' closing everything before returning.
Option Strict Off
Option Explicit On

Imports ADODB
Module Module28
	
	''' <summary>
	''' dbRs walks the driving table of each step, while dbRs02 is reopened once per driving row for
	''' a lookup or insert; both must be closed before the next Open because the same objects are
	''' reused throughout.
	''' </summary>
	Dim dbRs As New ADODB.Recordset
	Dim dbRs02 As New ADODB.Recordset
	Dim strSQL As String
	''' <summary>
	''' Set once in creatBabaFile and read by every step to bound its query to one calendar year.
	''' </summary>
	Dim tarYEAR As Long
	
	Public Sub creatBabaFile()
        ' With Option Strict Off the combo text is converted implicitly, so non-numeric text
        ' throws here before any database is opened.
        tarYEAR = frm02Kanri.cmbTarNen.Text
		
		' Order matters: calRtime reads rows inserted here, calRsisuu needs R_time, and calTsisuu
		' needs both the T_sisuu rows from writeDateToTsisuu and the R_sisuu values.
		Call writeRaceData()
		Call calRtime()
		Call calRsisuu()
		Call writeDateToTsisuu()
		Call calTsisuu()
		Call ComCreateFile()
		frm02Kanri.StatusLabel1.Text = "complete!!"
	End Sub
	
	''' <summary>
	''' Inserts a T_Rdata row for each qualifying RACE row of the target year, skipping races whose
	''' R_code already exists, so a rerun adds only new races.
	''' </summary>
	Private Sub writeRaceData()
		Call ADO_dbOpen(1, F_appPath() & "\JraVanDB.mdb", "")
        Call ADO_dbOpen(2, F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\DB\jra_data.mdb", "")
		
		strSQL = "SELECT * FROM RACE"
		strSQL = strSQL & " WHERE DataKubun <> '1'"
		strSQL = strSQL & " AND Year = '" & tarYEAR & "'"
		strSQL = strSQL & " ORDER BY Year DESC , MonthDay DESC , JyoCD DESC"
        dbRs.Open(strSQL, dbCon01, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
		If dbRs.RecordCount > 0 Then
			Dim lngAllCt As Integer, lngCt As Integer
			lngAllCt = dbRs.RecordCount
			lngCt = 0
			Do While dbRs.EOF = False
				lngCt = lngCt + 1
				frm02Kanri.StatusLabel1.Text = "①jra_data.mdbへ書込み " & Format(lngCt, "#,##0") & "/" & Format(lngAllCt, "#,##0")
				' Repaints the form only every 50 rows so the status label updates without a
				' refresh per record.
				If lngCt Mod 50 = 0 Then
					frm02Kanri.Refresh()
				End If
				
                strSQL = "SELECT * FROM T_Rdata"
                ' R_code is YEAR, JyoCD, Kaiji, Nichiji and RaceNum concatenated; calRtime later
                ' slices it by position (characters 1-4 year, 5-6 venue), so those widths must
                ' stay fixed.
                strSQL = strSQL & " WHERE R_code = '" & dbRs.Fields("YEAR").Value & dbRs.Fields("JyoCD").Value & dbRs.Fields("Kaiji").Value & dbRs.Fields("Nichiji").Value & dbRs.Fields("RaceNum").Value & "'"
				
				dbRs02.Open(strSQL, dbCon02, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
				' AndAlso guards the whole parenthesised test, so CLng is never applied to a
				' non-numeric JyoCD; only venue codes up to 10 with at least one finisher and no
				' existing row are inserted.
				If IsNumeric(dbRs.Fields("JyoCD").Value) = True _
				   AndAlso (dbRs02.RecordCount = 0 And dbRs.Fields("NyusenTosu").Value > 0 _
				   And CLng(dbRs.Fields("JyoCD").Value) <= 10) Then
					
					dbRs02.AddNew()
					dbRs02.Fields("R_code").Value = dbRs.Fields("YEAR").Value & dbRs.Fields("JyoCD").Value & dbRs.Fields("Kaiji").Value & dbRs.Fields("Nichiji").Value & dbRs.Fields("RaceNum").Value
					' MonthDay is MMDD, e.g. year 2020 with "0315" becomes "2020/03/15" before
					' CDate.
					dbRs02.Fields("R_date").Value = CDate(dbRs.Fields("YEAR").Value & "/" & Mid(dbRs.Fields("MonthDay").Value, 1, 2) & "/" & Mid(dbRs.Fields("MonthDay").Value, 3, 2))
					dbRs02.Fields("R_no").Value = CLng(dbRs.Fields("RaceNum").Value)
					
					Dim strZoku As String
					Dim strBarei As String
					Dim strJyoken As String
					Dim strSex As String
					' A graded race is classed by grade; any other grade leaves this empty so the
					' class falls back to the condition text.
					Select Case dbRs.Fields("GradeCD").Value
						Case "A"
							strZoku = "GI"
						Case "B"
							strZoku = "GII"
						Case "C"
							strZoku = "GIII"
						Case Else
							strZoku = ""
					End Select
					
					Select Case dbRs.Fields("SyubetuCD").Value
						Case "11", "21"
							strBarei = "2歳"
						Case "12", "22"
							strBarei = "3歳"
						Case Else
							strBarei = ""
					End Select
					
					' Unlisted condition codes use characters 2-3 as a number, e.g. "025" gives 25
					' and "2500万下"; a non-numeric code throws in CLng.
					Select Case dbRs.Fields("JyokenCD5").Value
						Case "701"
							strJyoken = "新馬"
						Case "702", "703"
							strJyoken = "未勝利"
						Case "005"
							strJyoken = "500万下"
						Case "010"
							strJyoken = "1000万下"
						Case "016"
							strJyoken = "1600万下"
						Case "999"
							strJyoken = "オープン"
						Case Else
							strJyoken = Format(CLng(Mid(dbRs.Fields("JyokenCD5").Value, 2, 2)), "##") & "00万下"
					End Select
					
                    strSex = objCodeConv.GetCodeName("2006", dbRs.Fields("KigoCD").Value, "1")
					
					'牝の競走は、牝の競走馬の間で取ってきたレースであることを意味する
					If Mid(dbRs.Fields("KigoCD").Value, 2, 1) = "2" Then
						strSex = "牝"
					Else
						strSex = ""
					End If
					
					' Grade takes precedence over condition, and R_class joins the parts, e.g.
					' "GI" & "3歳" & "牝" gives "GI3歳牝"; this text must match T_avetime.A_class for
					' calRsisuu to find an average.
					If strZoku <> "" Then
						dbRs02.Fields("R_class01").Value = strZoku
					Else
						dbRs02.Fields("R_class01").Value = strJyoken
					End If
					
					dbRs02.Fields("R_class02").Value = strBarei
					dbRs02.Fields("R_class03").Value = strSex
					If strZoku <> "" Then
						dbRs02.Fields("R_class").Value = strZoku & strBarei & strSex
					Else
						dbRs02.Fields("R_class").Value = strJyoken & strBarei & strSex
					End If
					
					dbRs02.Fields("R_name").Value = dbRs.Fields("Ryakusyo10").Value
					' TrackCD of 50 or more is stored as surface 2; otherwise the first letter of
					' the code-2009 name picks 0 for D or S and 1 for T, and any other letter
					' leaves R_siba unassigned.
					If CLng(dbRs.Fields("TrackCD").Value) >= 50 Then
						dbRs02.Fields("R_siba").Value = 2
					Else
                        Select Case Mid(objCodeConv.GetCodeName("2009", dbRs.Fields("TrackCD").Value, "3"), 1, 1)
							Case "D", "S"
								dbRs02.Fields("R_siba").Value = 0
							Case "T"
								dbRs02.Fields("R_siba").Value = 1
						End Select
					End If
					' Going is taken from the dirt or turf code according to surface; surface 2 or
					' an unassigned surface leaves R_baba unset.
					Select Case dbRs02.Fields("R_siba").Value
						Case 0
							dbRs02.Fields("R_baba").Value = CLng(dbRs.Fields("DirtBabaCD").Value)
						Case 1
							dbRs02.Fields("R_baba").Value = CLng(dbRs.Fields("SibaBabaCD").Value)
					End Select
					dbRs02.Fields("R_kyori").Value = CLng(dbRs.Fields("Kyori").Value)
					dbRs02.Fields("R_syurui").Value = 2
					dbRs02.Fields("R_tousuu").Value = CLng(dbRs.Fields("SyussoTosu").Value)
					dbRs02.Fields("R_zyo").Value = dbRs.Fields("JyoCD").Value
					dbRs02.Fields("R_zyo02").Value = "JRA"
					dbRs02.Update()
				End If
				' Closed every iteration because the next row reopens dbRs02 with different SQL.
				dbRs02.Close()
				dbRs.MoveNext()
			Loop 
		End If
		' Both connections are closed so the next step can reopen slots 1 and 2 on different
		' files.
		dbRs.Close()
		dbCon01.Close()
		dbCon02.Close()
	End Sub
	
	''' <summary>
	''' For each T_Rdata race of the year, reads that race's UMA_RACE rows and stores in R_time the
	''' mean finishing time of the 2nd to 4th placed runners.
	''' </summary>
	Private Sub calRtime()
        Call ADO_dbOpen(1, F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\DB\jra_data.mdb", "")
		Call ADO_dbOpen(2, F_appPath() & "\JraVanDB.mdb", "")
		
		Dim tarYEARAft As Date
		Dim tarYEARBef As Date
		' The range is half-open, e.g. year 2020 gives R_date >= #2020/01/01# AND R_date <
		' #2021/01/01#.
		tarYEARAft = CDate(CInt(tarYEAR) + 1 & "/01/01")
		tarYEARBef = CDate(tarYEAR & "/01/01")
		strSQL = "SELECT * FROM T_Rdata"
		strSQL = strSQL & " WHERE R_date >= #" & Format(tarYEARBef, "yyyy/MM/dd") & "# AND R_date < #" & Format(tarYEARAft, "yyyy/MM/dd") & "#"
		dbRs.Open(strSQL, dbCon01, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
		If dbRs.RecordCount > 0 Then
			dbRs.MoveFirst()
			Dim lngAllCt As Integer, lngCt As Integer
			lngAllCt = dbRs.RecordCount
			lngCt = 0
			Do While dbRs.EOF = False
				lngCt = lngCt + 1
				frm02Kanri.StatusLabel1.Text = "②R_timeの書込み " & Format(lngCt, "#,##0") & "/" & Format(lngAllCt, "#,##0")
				If lngCt Mod 50 = 0 Then
					frm02Kanri.Refresh()
				End If
				
                strSQL = "SELECT * FROM UMA_RACE"
                ' The JRA-VAN key is rebuilt from R_code slices and R_date, with the race number
                ' padded, e.g. 5 becomes "05".
                strSQL = strSQL & " WHERE Year = '" & Mid(dbRs.Fields("R_code").Value, 1, 4) & "'"
                strSQL = strSQL & " AND JyoCD = '" & Mid(dbRs.Fields("R_code").Value, 5, 2) & "'"
                strSQL = strSQL & " AND MonthDay = '" & Format(dbRs.Fields("R_date").Value, "MMdd") & "'"
                strSQL = strSQL & " AND RaceNum = '" & Format(dbRs.Fields("R_no").Value, "00") & "'"
				
				dbRs02.Open(strSQL, dbCon02, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
				' A race is processed only when at least R_tousuu runner rows exist and the first
				' row has a finishing position; otherwise R_time is left unchanged.
				If dbRs02.RecordCount >= dbRs.Fields("R_tousuu").Value AndAlso IsDBNull(dbRs02.Fields("NyusenJyuni").Value) = False Then
					Dim dblSum As Single
					Dim lngCt02 As Integer
					Dim rtime As String
					Dim jyuni As Single
					dblSum = 0
					lngCt02 = 0
					jyuni = 1
					Do While dbRs02.EOF = False
						' The winner is excluded, and ties can let more than three runners fall
						' within places 2-4.
						If dbRs02.Fields("NyusenJyuni").Value <= 4 And dbRs02.Fields("NyusenJyuni").Value >= 2 Then
							rtime = dbRs02.Fields("Time").Value
							' Time is M SS F, e.g. "1345" gives 1*60 + 34 + 5/10 = 94.5 seconds.
							dblSum = dblSum + CDbl(Mid(rtime, 1, 1)) * 60 + CDbl(Mid(rtime, 2, 2)) + CDbl(Mid(rtime, 4, 1)) / 10
							lngCt02 = lngCt02 + 1
						End If 
						dbRs02.MoveNext()
					Loop 
					' Zero is written when no runner placed 2nd to 4th, which calRsisuu's R_time >
					' 0 filter then excludes.
					If lngCt02 > 0 Then
						dbRs.Fields("R_time").Value = dblSum / lngCt02
						dbRs.Update()
					Else
						dbRs.Fields("R_time").Value = 0
						dbRs.Update()
					End If
				End If 
				dbRs02.Close()
				dbRs.MoveNext()
			Loop 
		End If 
		dbRs.Close()
		dbCon01.Close()
		dbCon02.Close()
	End Sub
	
	''' <summary>
	''' For turf and dirt races with a time, looks up the reference time in T_avetime by venue,
	''' class, distance and surface and stores R_time minus A_time, so a negative index means faster
	''' than average.
	''' </summary>
	Private Sub calRsisuu()
        Call ADO_dbOpen(1, F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\DB\jra_data.mdb", "")
		Call ADO_dbOpen(2, F_kanriDrive() & "\VB\NarTipsterGOLD\DB\motofile.mdb", "YOUR_DB_PASSWORD")
		
		Dim tarYEARAft As Date
		Dim tarYEARBef As Date
		tarYEARAft = CDate(CInt(tarYEAR) + 1 & "/01/01")
		tarYEARBef = CDate(tarYEAR & "/01/01")
		strSQL = "SELECT * FROM T_Rdata"
		strSQL = strSQL & " WHERE R_date >= #" & Format(tarYEARBef, "yyyy/MM/dd") & "# AND R_date < #" & Format(tarYEARAft, "yyyy/MM/dd") & "#"
		strSQL = strSQL & " AND R_time > 0"
		strSQL = strSQL & " AND R_siba < 2"
		dbRs.Open(strSQL, dbCon01, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
		If dbRs.RecordCount > 0 Then
			With dbRs
				.MoveFirst()
				Dim lngAllCt As Integer, lngCt As Integer
				lngAllCt = dbRs.RecordCount
				lngCt = 0
				Do While .EOF = False
					lngCt = lngCt + 1
					frm02Kanri.StatusLabel1.Text = "③R_sisuuの書込み " & Format(lngCt, "#,##0") & "/" & Format(lngAllCt, "#,##0")
					If lngCt Mod 50 = 0 Then
						frm02Kanri.Refresh()
					End If
					
					strSQL = "SELECT * FROM T_avetime"
					strSQL = strSQL & " WHERE A_zyo = '" & .Fields("R_zyo").Value & "'"
					strSQL = strSQL & " AND A_class = '" & .Fields("R_class").Value & "'"
					' Distance and surface are compared unquoted as numbers, venue and class as
					' quoted text.
					strSQL = strSQL & " AND A_kyori = " & .Fields("R_kyori").Value
					strSQL = strSQL & " AND A_siba = " & .Fields("R_siba").Value
					
					dbRs02.Open(strSQL, dbCon02, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
					If dbRs02.RecordCount > 0 AndAlso IsDBNull(dbRs02.Fields("A_time").Value) = False Then
						' e.g. R_time 94.5 and A_time 95.2 give R_sisuu -0.7; races without a
						' matching average keep their previous R_sisuu.
						.Fields("R_sisuu").Value = .Fields("R_time").Value - dbRs02.Fields("A_time").Value
						.Update()
					End If 
					dbRs02.Close()
					
					.MoveNext()
				Loop 
			End With
		End If
		dbRs.Close()
		dbCon02.Close()
		dbCon01.Close()
	End Sub
	
	''' <summary>
	''' For each SCHEDULE meeting day of the year that is earlier than today, adds two T_sisuu rows
	''' for that date and venue, one per surface, when none exist yet.
	''' </summary>
	Private Sub writeDateToTsisuu()
        Call ADO_dbOpen(1, F_appPath() & "\JraVanDB.mdb", "")
		Call ADO_dbOpen(2, F_kanriDrive() & "\VB\NarTipsterGOLD\DB\motofile.mdb", "YOUR_DB_PASSWORD")
		
		strSQL = "SELECT * FROM SCHEDULE"
		strSQL = strSQL & " WHERE Year = '" & tarYEAR & "'"
		strSQL = strSQL & " ORDER BY Year DESC , MonthDay DESC , JyoCD DESC"
		dbRs.Open(strSQL, dbCon01, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
		If dbRs.RecordCount > 0 Then
			Dim lngAllCt As Integer, lngCt As Integer
			lngAllCt = dbRs.RecordCount
			lngCt = 0
			Do While dbRs.EOF = False
				Dim lngDate As Integer
				' Reading MonthDay as a number lets Format "0000" restore the leading zero, e.g.
				' "0105" becomes 105 and then "0105".
				lngDate = dbRs.Fields("MonthDay").Value
				lngCt = lngCt + 1
				frm02Kanri.StatusLabel1.Text = "④開催日の書込み " & Format(lngCt, "#,##0") & "/" & Format(lngAllCt, "#,##0")
				If lngCt Mod 50 = 0 Then
					frm02Kanri.Refresh()
				End If
				
				' Year and month-day are compared, so every meeting day before today gets rows.
				If CLng(dbRs.Fields("Year").Value & Format(lngDate, "0000")) < CLng(Format(Today, "yyyyMMdd")) Then
					strSQL = "SELECT * FROM T_sisuu"
					strSQL = strSQL & " WHERE S_date = #" & dbRs.Fields("Year").Value & "/" & Mid(dbRs.Fields("MonthDay").Value, 1, 2) & "/" & Mid(dbRs.Fields("MonthDay").Value, 3, 2) & "#"
					strSQL = strSQL & " AND S_zyo = '" & dbRs.Fields("JyoCD").Value & "'"
					dbRs02.Open(strSQL, dbCon02, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
					' The check covers date and venue only, so if any row exists neither surface
					' row is added again on a rerun.
					If dbRs02.RecordCount = 0 Then
						dbRs02.AddNew()
						dbRs02.Fields("S_date").Value = CDate(dbRs.Fields("Year").Value & "/" & Mid(dbRs.Fields("MonthDay").Value, 1, 2) & "/" & Mid(dbRs.Fields("MonthDay").Value, 3, 2))
						dbRs02.Fields("S_zyo").Value = dbRs.Fields("JyoCD").Value
						dbRs02.Fields("S_siba").Value = 0
						dbRs02.Update()
						
						dbRs02.AddNew()
						dbRs02.Fields("S_date").Value = CDate(dbRs.Fields("Year").Value & "/" & Mid(dbRs.Fields("MonthDay").Value, 1, 2) & "/" & Mid(dbRs.Fields("MonthDay").Value, 3, 2))
						dbRs02.Fields("S_zyo").Value = dbRs.Fields("JyoCD").Value
						dbRs02.Fields("S_siba").Value = 1
						dbRs02.Update()
					End If 
					dbRs02.Close()
				End If 
				
				dbRs.MoveNext()
			Loop 
		End If 
		dbRs.Close()
		dbCon02.Close()
		dbCon01.Close()
		
	End Sub
	
	''' <summary>
	''' For each T_sisuu row of the year with a numeric venue, averages the non-zero R_sisuu of
	''' races with the same date, venue and surface into S_sisuu, recording the race count in
	''' S_taisyo.
	''' </summary>
	Private Sub calTsisuu()
        Call ADO_dbOpen(1, F_kanriDrive() & "\VB\NarTipsterGOLD\DB\motofile.mdb", "YOUR_DB_PASSWORD")
        Call ADO_dbOpen(2, F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\DB\jra_data.mdb", "")

        Dim tarYEARAft As Date
        Dim tarYEARBef As Date
        Dim lngAllCt As Integer, lngCt As Integer
        tarYEARAft = CDate(CInt(tarYEAR) + 1 & "/01/01")
        tarYEARBef = CDate(tarYEAR & "/01/01")
        strSQL = "SELECT * FROM T_sisuu"
        strSQL = strSQL & " WHERE S_date >= #" & Format(tarYEARBef, "yyyy/MM/dd") & "# AND S_date < #" & Format(tarYEARAft, "yyyy/MM/dd") & "#"
        dbRs.Open(strSQL, dbCon01, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        lngAllCt = dbRs.RecordCount
        lngCt = 0
        If dbRs.RecordCount > 0 Then
            Do While dbRs.EOF = False
                lngCt = lngCt + 1
                frm02Kanri.StatusLabel1.Text = "⑤S_sisuuの書込み " & Format(lngCt, "#,##0") & "/" & Format(lngAllCt, "#,##0")
                If lngCt Mod 50 = 0 Then
                    frm02Kanri.Refresh()
                End If

                If IsNumeric(dbRs.Fields("S_zyo").Value) = True Then
                    strSQL = "SELECT * FROM T_Rdata"
                    strSQL = strSQL & " WHERE R_date = #" & Format(dbRs.Fields("S_date").Value, "yyyy/MM/dd") & "#"
                    strSQL = strSQL & " AND R_zyo = '" & dbRs.Fields("S_zyo").Value & "'"
                    strSQL = strSQL & " AND R_siba = " & dbRs.Fields("S_siba").Value
                    strSQL = strSQL & " AND R_sisuu <> 0"
                    Dim dblSum As Single
                    Dim dblAve As Single
                    Dim lngCt02 As Long
                    dblSum = 0
                    lngCt02 = 0
                    dblAve = 0
                    dbRs02.Open(strSQL, dbCon02, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    Dim listVal() As Single
                    ' Sized from the record count; zero rows gives ReDim listVal(-1), an empty
                    ' array, which the loop below never indexes.
                    ReDim listVal(dbRs02.RecordCount - 1)
                    If dbRs02.RecordCount > 0 Then
                        ' Going is copied from the first matching race only.
                        dbRs.Fields("S_baba").Value = dbRs02.Fields("R_baba").Value
                    End If

                    Do While dbRs02.EOF = False
                        listVal(lngCt02) = dbRs02.Fields("R_sisuu").Value
                        dblSum = dblSum + dbRs02.Fields("R_sisuu").Value
                        lngCt02 = lngCt02 + 1
                        dbRs02.MoveNext()
                    Loop
                    ' With three or more values one maximum and one minimum are dropped, e.g. 1.0,
                    ' -0.5, 0.3, 0.8 gives (1.6 - 1.0 + 0.5) / 2 = 0.55; with one or two values
                    ' the plain mean is used.
                    If lngCt02 > 2 Then
                        Dim dblMax As Single
                        Dim dblMin As Single
                        dblMax = listVal.Max()
                        dblMin = listVal.Min()
                        dblSum = dblSum - dblMax - dblMin

                        dblAve = dblSum / (lngCt02 - 2)
                    Else
                        dblAve = dblSum / lngCt02
                    End If

                    ' With no matching races the division above has no count, and this guard keeps
                    ' that result from being written.
                    If lngCt02 > 0 Then
                        dbRs.Fields("S_taisyo").Value = lngCt02
                        dbRs.Fields("S_sisuu").Value = dblAve
                    End If
                    dbRs02.Close()
                End If 
                ' No explicit Update is called on dbRs; the pending edits are saved when ADO moves
                ' off the edited record here.
                dbRs.MoveNext()
            Loop 
        End If 
        dbRs.Close()
        dbCon02.Close()
        dbCon01.Close()
    End Sub
	
	''' <summary>
	''' Stamps today's date into the version table, then copies motofile.mdb to the information
	''' folder as a .nar file named with a six-digit yyMMdd stamp.
	''' </summary>
	Private Sub ComCreateFile()
        Call ADO_dbOpen(1, F_kanriDrive() & "\VB\NarTipsterGOLD\DB\motofile.mdb", "YOUR_DB_PASSWORD")
        Dim strMyDrive As String
        strMyDrive = F_kanriDrive() & "\VB\NarTipsterGOLD\DB\motofile.mdb"
		
		strSQL = "SELECT * FROM version "
		dbRs02.Open(strSQL, dbCon01, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
		' No filter is used, so the edit goes to whichever record the recordset opens on.
		dbRs02.Fields("date").Value = Today
		dbRs02.Fields("newDate").Value = Today
		dbRs02.Update()
		dbRs02.Close()
		
		' The final True overwrites a file of the same name, so a second run on the same day
		' replaces the earlier copy.
		System.IO.File.Copy(strMyDrive, F_kanriDrive() & "\VB\NarTipsterGOLD\情報ファイル\" & "GOLD" & "情報ファイル" & Format(Now, "yyMMdd") & ".nar", True)
		dbCon01.Close()
	End Sub
	
End Module
