' Parses one raw record buffer into the JV_CC_INFO structure mBuf and writes it as one row of the
' COURSE_CHANGE table. Add is the entry point: it fills mBuf with SetData, tries InsertDB through
' the recordset opened by the constructor, and turns to UpdateDB's parameterized UPDATE when the
' insert returns False. Both write paths read the shared mBuf, so they only make sense after
' SetData has run. Each write runs in its own transaction on the shared connection gCon, and Close
' releases the recordset.
Option Strict Off
Option Explicit On
Friend Class ZclsImportCC
	'=========================================================
	'(高速)成績レース詳細クラス
	'・各開催場の重賞レースレース情報を取得するためのクラス
	'=========================================================
	
	
	Private mBuf As JVLink_Stluct.JV_CC_INFO
	
	''' <summary>
	''' Forward-only recordset with pessimistic locking over the whole table, opened by the
	''' constructor and used by InsertDB to add rows; Close sets it to Nothing.
	''' </summary>
	Private mRS As ADODB.Recordset
	
	Private Sub Class_Initialize_Renamed()
		'********************************************************************************************
		'処理内容　：
		'引　数　：
		'戻り値　：
		'備　考　：
		'********************************************************************************************
		
		On Error GoTo LblError
		
		
		Dim SQL As String

		'レコードセットオープン
		SQL = "SELECT * FROM COURSE_CHANGE"
		mRS = New ADODB.Recordset
		' This recordset stays open for the object's whole life and InsertDB adds rows through it.
		' An error here is passed on to the caller, so no object is built without it.
		mRS.Open(SQL, gCon, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockPessimistic)
		
LblExit: 
		Exit Sub
LblError: 
		' Re-raises with the original number, source and description, so the caller of New sees
		' the same error.
		Err.Raise(Err.Number, Err.Source, Err.Description)
	End Sub
	
	Public Sub New()
		
		Class_Initialize_Renamed()
		
	End Sub
	
	''' <summary>
	''' Closing the recordset ends InsertDB's ability to add rows through this object.
	''' </summary>
	Public Sub Close()
		
		mRS.Close()
		mRS = Nothing
		
	End Sub
	
	
	Private Sub Class_Terminate_Renamed()
		'********************************************************************************************
		'処理内容　：
		'引　数　：
		'戻り値　：
		'備　考　：
		'********************************************************************************************
		
		On Error GoTo LblError
		
		
' No cleanup is done here, so the recordset is released only by Close.
LblExit: 
		Exit Sub
LblError: 
		Resume LblExit
	End Sub
	
	'UPGRADE_NOTE: Class_Terminate は、アップグレードされませんでした。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm' をクリックしてください。
	Protected Overrides Sub Finalize()
		' Runs the terminate routine, which does nothing beyond its error handler.
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub
	
	Public Function Add(ByRef strBuf As String, ByVal lngBufSize As Integer) As Boolean
		'********************************************************************************************
		'処理内容　：取得バッファの内容をインスタンスに反映し、データベースへの書き込みを行う
		'引　数　：strBuf 取得した開催場毎レース詳細データ
		'戻り値　：True:書き込み成功　False：書き込み失敗
		'備　考　：
		'********************************************************************************************
		
		On Error GoTo LblError
		
		
		Dim strMakeDate As String
		
		'データをセット
		Call mBuf.SetData(strBuf)
		
		' The date parts are joined with no separator, e.g. "2004", "05", "01" give "20040501",
		' the same text InsertDB writes into MakeDate.
		strMakeDate = mBuf.head.MakeDate.Year & mBuf.head.MakeDate.Month & mBuf.head.MakeDate.Day
		
		'登録
		If Not InsertDB Then
			' The update runs whenever InsertDB returns False, whatever caused the insert to fail.
			' A failed update returns False.
			If Not UpdateDB(strMakeDate) Then Exit Function
		End If
		
		' Reached only when one of the two writes succeeded; the Exit Function above leaves the
		' result at its default of False.
		Add = True
		
LblExit: 
		Exit Function
LblError: 
		' Errors from SetData or from building the date end here as a failed Add.
		Add = False
		Resume LblExit
	End Function
	
	''' <summary>
	''' Opens a transaction, adds one row through mRS and commits. On any error it discards the
	''' pending row, rolls back and returns False, which Add reads as the cue to update instead.
	''' </summary>
	Public Function InsertDB() As Boolean
		'********************************************************************************************
		'処理内容　：インスタンスの値をデータベースへ書き込む
		'引　数　：
		'戻り値　：True:書き込み成功　False：書き込み失敗
		'備　考　：
		'********************************************************************************************
		
		On Error GoTo LblError
		
		'トランザクション開始
		gCon.BeginTrans()
		
		'新規レコード作成
		mRS.AddNew()
		
		'レコードに書き込む
		mRS.Fields("RecordSpec").Value = mBuf.head.RecordSpec
		mRS.Fields("DataKubun").Value = mBuf.head.DataKubun
		mRS.Fields("MakeDate").Value = mBuf.head.MakeDate.Year & mBuf.head.MakeDate.Month & mBuf.head.MakeDate.Day
		
		mRS.Fields("Year").Value = mBuf.id.Year
		mRS.Fields("MonthDay").Value = mBuf.id.MonthDay
		mRS.Fields("JyoCD").Value = mBuf.id.JyoCD
		mRS.Fields("Kaiji").Value = mBuf.id.Kaiji
		mRS.Fields("Nichiji").Value = mBuf.id.Nichiji
		mRS.Fields("RaceNum").Value = mBuf.id.RaceNum
		
		' Month, day, hour and minute are joined, e.g. "05", "01", "09", "30" give "05010930".
		' UpdateDB builds the same string for both its SET list and its WHERE clause.
		mRS.Fields("HappyoTime").Value = mBuf.HappyoTime.Month & mBuf.HappyoTime.Day & mBuf.HappyoTime.Hour & mBuf.HappyoTime.Minute
		mRS.Fields("AtoKyori").Value = mBuf.CCInfoAfter.Kyori
		mRS.Fields("AtoTruckCD").Value = mBuf.CCInfoAfter.TruckCd
		mRS.Fields("MaeKyori").Value = mBuf.CCInfoBefore.Kyori
		mRS.Fields("MaeTruckCD").Value = mBuf.CCInfoBefore.TruckCd
		mRS.Fields("JiyuCD").Value = mBuf.JiyuCd
		
		mRS.Update()
		
		'トランザクション終了
		gCon.CommitTrans()
		
		InsertDB = True
		
LblExit: 
		Exit Function
LblError: 
		InsertDB = False
		
		' Dropping the unsaved new row first leaves the recordset ready for the next AddNew once
		' the transaction is rolled back.
		mRS.CancelUpdate()
		
		gCon.RollbackTrans()
		Resume LblExit
	End Function
	
	''' <summary>
	''' Builds an UPDATE with "?" placeholders and appends one parameter right after each
	''' placeholder. ADO binds these by position, so the order of AddParam calls must follow the
	''' order of "?" in the text. SS and SE wrap every column name.
	''' </summary>
	Public Function UpdateDB(ByVal strMakeDate As String) As Boolean
		'********************************************************************************************
		'処理内容　：インスタンスの値でデータベースを更新する。
		'引　数　：
		'戻り値　：True:正常終了、False:異常終了
		'備　考　："
		'********************************************************************************************
		
		On Error GoTo LblError
		
		Dim strSQL As String
		Dim cmd As ADODB.Command
		
		'トランザクション開始
		gCon.BeginTrans()
		
		cmd = New ADODB.Command
		cmd.ActiveConnection = gCon
		
		'更新
		strSQL = "UPDATE COURSE_CHANGE SET "
		strSQL = strSQL & SS & "RecordSpec" & SE & "=?,"
		AddParam(cmd, mBuf.head.RecordSpec)
		strSQL = strSQL & SS & "DataKubun" & SE & "=?,"
		AddParam(cmd, mBuf.head.DataKubun)
		strSQL = strSQL & SS & "MakeDate" & SE & "=?,"
		AddParam(cmd, strMakeDate)
		
		strSQL = strSQL & SS & "Year" & SE & "=?,"
		AddParam(cmd, mBuf.id.Year)
		strSQL = strSQL & SS & "MonthDay" & SE & "=?,"
		AddParam(cmd, mBuf.id.MonthDay)
		strSQL = strSQL & SS & "JyoCD" & SE & "=?,"
		AddParam(cmd, mBuf.id.JyoCD)
		strSQL = strSQL & SS & "Kaiji" & SE & "=?,"
		AddParam(cmd, mBuf.id.Kaiji)
		strSQL = strSQL & SS & "Nichiji" & SE & "=?,"
		AddParam(cmd, mBuf.id.Nichiji)
		strSQL = strSQL & SS & "RaceNum" & SE & "=?,"
		AddParam(cmd, mBuf.id.RaceNum)
		
		strSQL = strSQL & SS & "HappyoTime" & SE & "=?,"
		AddParam(cmd, mBuf.HappyoTime.Month & mBuf.HappyoTime.Day & mBuf.HappyoTime.Hour & mBuf.HappyoTime.Minute)
		strSQL = strSQL & SS & "AtoKyori" & SE & "=?,"
		AddParam(cmd, mBuf.CCInfoAfter.Kyori)
		strSQL = strSQL & SS & "AtoTruckCD" & SE & "=?,"
		AddParam(cmd, mBuf.CCInfoAfter.TruckCd)
		strSQL = strSQL & SS & "MaeKyori" & SE & "=?,"
		AddParam(cmd, mBuf.CCInfoBefore.Kyori)
		strSQL = strSQL & SS & "MaeTruckCD" & SE & "=?,"
		AddParam(cmd, mBuf.CCInfoBefore.TruckCd)
		strSQL = strSQL & SS & "JiyuCD" & SE & "=?,"
		AddParam(cmd, mBuf.JiyuCd)
		
		'最後のカンマを削除
		strSQL = Left(strSQL, Len(strSQL) - 1)
		
		' The row is matched on the six id fields plus HappyoTime. An UPDATE that matches no row
		' still executes without error, so UpdateDB returns True in that case.
		strSQL = strSQL & " WHERE "
		strSQL = strSQL & SS & "Year" & SE & "=?"
		AddParam(cmd, mBuf.id.Year)
		strSQL = strSQL & " AND " & SS & "MonthDay" & SE & "=?"
		AddParam(cmd, mBuf.id.MonthDay)
		strSQL = strSQL & " AND " & SS & "JyoCD" & SE & "=?"
		AddParam(cmd, mBuf.id.JyoCD)
		strSQL = strSQL & " AND " & SS & "Kaiji" & SE & "=?"
		AddParam(cmd, mBuf.id.Kaiji)
		strSQL = strSQL & " AND " & SS & "Nichiji" & SE & "=?"
		AddParam(cmd, mBuf.id.Nichiji)
		strSQL = strSQL & " AND " & SS & "RaceNum" & SE & "=?"
		AddParam(cmd, mBuf.id.RaceNum)
		strSQL = strSQL & " AND " & SS & "HappyoTime" & SE & "=?"
		AddParam(cmd, mBuf.HappyoTime.Month & mBuf.HappyoTime.Day & mBuf.HappyoTime.Hour & mBuf.HappyoTime.Minute)
		
		cmd.CommandText = strSQL
		cmd.Execute()
		
		'トランザクション終了
		gCon.CommitTrans()
		UpdateDB = True
		
LblExit: 
		Exit Function
LblError: 
		
		'トランザクション終了
		gCon.RollbackTrans()
		UpdateDB = False
		Resume LblExit
	End Function
	
	''' <summary>
	''' Every value goes in as a variable-length wide-string input parameter, so values that are not
	''' strings are turned into text on the way in. The declared size is the text length, raised to
	''' 1 for an empty string so it is never zero.
	''' </summary>
	Private Sub AddParam(ByVal cmd As ADODB.Command, ByVal strValue As String)
		'パラメータを追加する
		Dim lngSize As Integer
		
		lngSize = Len(strValue)
		If lngSize < 1 Then lngSize = 1
		cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, lngSize, strValue))
	End Sub
End Class
