' Finds a meeting date in T_kaisai and draws that day's venue grid on frm05Kaisai.
' kaisaiWriteFirst picks the latest date on or before today. kaisaiWritePre picks the latest date
' before the one shown in Label1, and kaisaiWriteNext picks the one after it. Each calls
' ADO_dbOpen first and closes dbCon01 only after WriteKaisaiGrid, which queries through dbCon01,
' has run.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Module Module29
	
    Public Sub kaisaiWriteFirst()
        Dim Rs01 As New ADODB.Recordset
        Dim Rs02 As New ADODB.Recordset
        Dim SQL As String
		Dim kaisaiYearMonthDay As Integer
		Dim Year As String
		Dim MonthDay As String
		Dim workYearMonthDay As Integer

        ' Today as a yyyyMMdd integer, so it compares with each row's Year and MonthDay joined the
        ' same way.
        workYearMonthDay = CInt(VB.Format(Today, "yyyyMMdd"))

        Call ADO_dbOpen(1, F_appPath() & "\narbase.dat", "DB_PASSWORD")

        SQL = "SELECT * FROM T_kaisai "
        SQL = SQL & "ORDER BY Year DESC,MonthDay DESC;"
        Call Rs01.Open(SQL, dbCon01, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        Do Until Rs01.EOF = True
            ' Year and the four-character MonthDay (month, then day) are joined as text and
            ' converted to one integer.
            kaisaiYearMonthDay = Rs01.Fields("Year").Value & Rs01.Fields("MonthDay").Value
            ' Rows come newest first, so the first row that passes is the latest meeting on or
            ' before today.
            If kaisaiYearMonthDay <= workYearMonthDay Then
                Year = Rs01.Fields("Year").Value
                MonthDay = Rs01.Fields("MonthDay").Value
                Exit Do
            End If
            Rs01.MoveNext()
        Loop

        Call Rs01.Close()

        ' With no meeting on or before today no day is shown.
        If Year <> "" Then Call WriteKaisaiGrid(Year, MonthDay)

        Call dbCon01.Close()

	End Sub

	Public Sub kaisaiWritePre()
		Dim Rs01 As New ADODB.Recordset
		Dim Rs02 As New ADODB.Recordset
		Dim SQL As String
		Dim kaisaiYearMonthDay As Integer
		Dim Year As String
		Dim MonthDay As String
		Dim workYearMonthDay As Integer
		
		' Label1 starts with yyyy/MM/dd, and characters 1–4, 6–7 and 9–10 give yyyyMMdd.
		' Subtracting one makes the test below strictly earlier than the shown day; it is only a
		' bound, so a day of 01 becoming 00 still works.
		workYearMonthDay = CInt(VB.Format(VB.Mid(frm05Kaisai.Label1.Text, 1, 4) & VB.Mid(frm05Kaisai.Label1.Text, 6, 2) & VB.Mid(frm05Kaisai.Label1.Text, 9, 2), "")) - 1
		
		Call ADO_dbOpen(1, F_appPath & "\narbase.dat", "DB_PASSWORD")
		
		SQL = "SELECT * FROM T_kaisai "
		SQL = SQL & "ORDER BY Year DESC,MonthDay DESC;"
		Call Rs01.Open(SQL, dbCon01, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
		
		Do Until Rs01.EOF = True
			kaisaiYearMonthDay = Rs01.Fields("Year").Value & Rs01.Fields("MonthDay").Value
			If kaisaiYearMonthDay <= workYearMonthDay Then
				Year = Rs01.Fields("Year").Value
				MonthDay = Rs01.Fields("MonthDay").Value
				Exit Do
			End If
			Rs01.MoveNext()
		Loop 
		
		Call Rs01.Close()
		
		' With no earlier meeting the shown day stays.
		If Year <> "" Then Call WriteKaisaiGrid(Year, MonthDay)
		
		Call dbCon01.Close()
	End Sub
	
	Public Sub kaisaiWriteNext()
		Dim Rs01 As New ADODB.Recordset
		Dim Rs02 As New ADODB.Recordset
		Dim SQL As String
		Dim kaisaiYearMonthDay As Integer
		Dim Year As String
		Dim MonthDay As String
		Dim workYearMonthDay As Integer
		
		' There is no subtraction here, because the scan must stop on the shown day's own row.
		workYearMonthDay = CInt(VB.Format(VB.Mid(frm05Kaisai.Label1.Text, 1, 4) & VB.Mid(frm05Kaisai.Label1.Text, 6, 2) & VB.Mid(frm05Kaisai.Label1.Text, 9, 2), ""))
		
		Call ADO_dbOpen(1, F_appPath & "\narbase.dat", "DB_PASSWORD")
		
		SQL = "SELECT * FROM T_kaisai "
		SQL = SQL & "ORDER BY Year DESC,MonthDay DESC;"
		Call Rs01.Open(SQL, dbCon01, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
		
		Do Until Rs01.EOF = True
			kaisaiYearMonthDay = Rs01.Fields("Year").Value & Rs01.Fields("MonthDay").Value
			' Each date has several rows, one per venue, and this stops at the topmost one, so the
			' single step back lands on a later date. If no row passes, the cursor sits at EOF and
			' the step back reaches the oldest row.
			If kaisaiYearMonthDay <= workYearMonthDay Then
				Year = Rs01.Fields("Year").Value
				MonthDay = Rs01.Fields("MonthDay").Value
				Exit Do
			End If
			Rs01.MoveNext()
		Loop 
		
		' The rows are sorted newest first, so stepping back one row moves to the next later
		' meeting. With none later the shown day stays.
		Call Rs01.MovePrevious()
		If Rs01.BOF = False Then
			Year = Rs01.Fields("Year").Value
			MonthDay = Rs01.Fields("MonthDay").Value
		End If
		
		Call Rs01.Close()
		
		Call WriteKaisaiGrid(Year, MonthDay)
		
		Call dbCon01.Close()
	End Sub
	
	Private Sub WriteKaisaiGrid(ByVal Year As String, ByVal MonthDay As String)
		Dim i As Integer
		Dim Rs01 As New ADODB.Recordset
		Dim Rs02 As New ADODB.Recordset
		Dim SQL As String
		Dim strTitle(10) As String
		Dim startColumn As Integer
		Dim endColumn As Integer
		Dim startRow As Integer
		Dim endRow As Integer
		Dim workColumn As Integer
		
		frm05Kaisai.Show()
		
		i = 0
        SQL = "SELECT * FROM T_kaisai "
        ' Quotes are doubled so Year and MonthDay stay string literals, and the rows come back
        ' ordered by venue code.
        SQL = SQL & "WHERE Year = '" & Replace(Year, "'", "''") & "' AND MonthDay = '" & Replace(MonthDay, "'", "''") & "' "
        SQL = SQL & "ORDER BY JyoCD;"
        Call Rs01.Open(SQL, dbCon01, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs01.RecordCount > 0 Then
            Do Until Rs01.EOF = True
                ' Only numeric JyoCD values are kept. Because i is raised before storing, venues
                ' fill strTitle from index 1 and strTitle(0) stays empty.
                If IsNumeric(Rs01.Fields("JyoCD").Value) = True Then
                    i = i + 1
                    strTitle(i) = Rs01.Fields("JyoCD").Value
                End If
                Rs01.MoveNext()
            Loop
        End If
		Call Rs01.Close()

		startRow = 0
		With frm05Kaisai.gridKaisai
			.ReadOnly = True
			.ColumnHeadersVisible = False
			.RowHeadersVisible = False
			.RowCount = 1
			.ColumnCount = 13
			' startRow is 0 here, so all 13 columns start at width 40.
			For workColumn = startRow To .ColumnCount - 1
				.Columns(workColumn).Width = 40
			Next 
			.Columns(0).Width = 55
			
			' The label gets yyyy/MM/dd plus the F_chengeYoubi result. The Pre and Next routines
			' parse its first ten characters back.
			frm05Kaisai.Label1.Text = Year & "/" & Mid(MonthDay, 1, 2) & "/" & Mid(MonthDay, 3, 2) & F_chengeYoubi(CDate(Year & "/" & Mid(MonthDay, 1, 2) & "/" & Mid(MonthDay, 3, 2)))
			
			' With no numeric venue the label still changes, but the rows are not rebuilt.
			If i > 0 Then
				' Mono: a row made before ColumnCount grew keeps one cell, and the new-row drops its values.
				.AllowUserToAddRows = False
				.Rows.Clear()
				frm05Kaisai.gridKaisai.RowCount = i
				
				endRow = 0
				
				' booKigen decides whether the race cells 1R to 12R are written or only 1R.
				If booKigen = True Then
					endColumn = 12
				Else
					endColumn = 1
				End If
				
				' i is reused as the array index, and empty slots are skipped, so row n gets the
				' nth kept venue in JyoCD order.
				For i = 0 To 10
					If strTitle(i) <> "" Then
						endRow = endRow + 1
						.Item(0, endRow - 1).Value = F_convertJraCodeToName(strTitle(i))
						.Item(0, endRow - 1).Style.BackColor = System.Drawing.Color.LightBlue
                        .Item(0, endRow - 1).Style.Font = New Font(frm05Kaisai.gridKaisai.Font, FontStyle.Bold)
						
                        For startColumn = 1 To endColumn
							.Item(startColumn, endRow - 1).Value = CStr(startColumn) & "R"
                            .Item(startColumn, endRow - 1).Style.Font = New Font(frm05Kaisai.gridKaisai.Font, FontStyle.Underline)
                            .Item(startColumn, endRow - 1).Style.ForeColor = System.Drawing.Color.Blue
                        Next 
					End If
				Next 
			End If
		End With
	End Sub
End Module
