''' <summary>
''' Imports parsed JV_AV_INFO records into the TORIKESI_JYOGAI table, one record per call to Add.
''' Add parses the text into mBuf and then tries InsertDB, which adds a row through the recordset
''' opened in the constructor. If that insert raises any error, Add falls back to UpdateDB, which
''' overwrites the matching row with a built UPDATE statement. Each write runs in its own
''' transaction on the shared connection gCon and is rolled back on error. Close releases the
''' recordset after the last record.
''' </summary>
Friend Class ZclsImportAV
    ''' <summary>
    ''' Holds the record most recently parsed by Add, which InsertDB and UpdateDB both read.
    ''' </summary>
    Private mBuf As JVLink_Stluct.JV_AV_INFO
    ''' <summary>
    ''' Used only for inserts. Updates bypass it and run SQL directly on gCon.
    ''' </summary>
    Private mRS As ADODB.Recordset
#Region "初期化・終了処理"
    '初期化
    Private Sub Class_Initialize_Renamed()
        On Error GoTo ErrorExit
        Dim SQL As String
        SQL = "SELECT * FROM TORIKESI_JYOGAI"
        mRS = New ADODB.Recordset
        ' Opened once per instance and reused for every insert. Close must be called to release
        ' it, since the terminate routine does nothing. An error here is passed on to the caller.
        mRS.Open(SQL, gCon, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockPessimistic, -1)
ExitPoint:
        Exit Sub
ErrorExit:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Public Sub Close()
        mRS.Close()
        mRS = Nothing
    End Sub
    '終了処理
    Private Sub Class_Terminate_Renamed()
        On Error GoTo ErrorExit
ExitPoint:
        Exit Sub
ErrorExit:
        Resume ExitPoint
    End Sub
#End Region

    'レコードをセット＆チェック
    Public Function Add(ByRef strBuf As String, ByVal lngBufSize As Integer) As Boolean
        On Error GoTo ErrorExit
        ' Refills mBuf from strBuf, overwriting the previous record.
        mBuf.SetData(strBuf)
        'YYYY+MM+DD
        Dim strMakeDate As String = mBuf.head.MakeDate.Year _
            & mBuf.head.MakeDate.Month _
            & mBuf.head.MakeDate.Day

        'DBに無ければ挿入
        If Me.InsertDB = False Then
            ' Exit Function here leaves Add at its default value of False.
            If Not Me.UpdateDB(strMakeDate) Then Exit Function
        End If
        ' True once the row is inserted or updated; a failed update returns False.
        Add = True
ExitPoint:
        Exit Function
ErrorExit:
        Add = False
        Resume ExitPoint
    End Function
    'DB挿入
    Public Function InsertDB() As Boolean
        On Error GoTo ErrorExit
        ' Each record is committed on its own, so one failed record never undoes earlier ones.
        gCon.BeginTrans()
        mRS.AddNew()
        mRS.Fields("RecordSpec").Value = mBuf.head.RecordSpec
        mRS.Fields("DataKubun").Value = mBuf.head.DataKubun
        ' Parts are joined with no separators, giving the same text as strMakeDate in Add, which
        ' UpdateDB compares against the stored value.
        mRS.Fields("MakeDate").Value = mBuf.head.MakeDate.Year _
            & mBuf.head.MakeDate.Month _
            & mBuf.head.MakeDate.Day
        mRS.Fields("Year").Value = mBuf.id.Year
        mRS.Fields("MonthDay").Value = mBuf.id.MonthDay
        mRS.Fields("JyoCD").Value = mBuf.id.JyoCD
        mRS.Fields("Kaiji").Value = mBuf.id.Kaiji
        mRS.Fields("Nichiji").Value = mBuf.id.Nichiji
        mRS.Fields("RaceNum").Value = mBuf.id.RaceNum
        ' Month, day, hour and minute are joined with no separators, in the same form that
        ' UpdateDB writes.
        mRS.Fields("HappyoTime").Value = mBuf.HappyoTime.Month _
            & mBuf.HappyoTime.Day _
            & mBuf.HappyoTime.Hour _
            & mBuf.HappyoTime.Minute
        mRS.Fields("Umaban").Value = mBuf.Umaban
        mRS.Fields("Bamei").Value = mBuf.Bamei
        mRS.Fields("JiyuKubun").Value = mBuf.JiyuKubun
        mRS.Update()
        gCon.CommitTrans()
        InsertDB = True
ExitPoint:
        Exit Function
ErrorExit:
        InsertDB = False
        ' Discards the pending AddNew row before rolling back, so the recordset can take the next
        ' Add.
        mRS.CancelUpdate()
        gCon.RollbackTrans()
        Resume ExitPoint
    End Function
    Public Function UpdateDB(ByVal strMakeDate As String) As Boolean
        On Error GoTo ErrorExit
        gCon.BeginTrans()
        '値のセット
        Dim strSQL As String
        strSQL = "UPDATE TORIKESI_JYOGAI SET "
        strSQL = strSQL & SS & "RecordSpec" & SE & "='" & Replace(mBuf.head.RecordSpec, "'", "''") & "',"
        strSQL = strSQL & SS & "DataKubun" & SE & "='" & Replace(mBuf.head.DataKubun, "'", "''") & "',"
        strSQL = strSQL & SS & "MakeDate" & SE & "= '" & Replace(strMakeDate, "'", "''") & "',"
        strSQL = strSQL & SS & "Year" & SE & "='" & Replace(mBuf.id.Year, "'", "''") & "',"
        strSQL = strSQL & SS & "MonthDay" & SE & "='" & Replace(mBuf.id.MonthDay, "'", "''") & "',"
        strSQL = strSQL & SS & "JyoCD" & SE & "='" & Replace(mBuf.id.JyoCD, "'", "''") & "',"
        strSQL = strSQL & SS & "Kaiji" & SE & "='" & Replace(mBuf.id.Kaiji, "'", "''") & "',"
        strSQL = strSQL & SS & "Nichiji" & SE & "='" & Replace(mBuf.id.Nichiji, "'", "''") & "',"
        strSQL = strSQL & SS & "RaceNum" & SE & "='" & Replace(mBuf.id.RaceNum, "'", "''") & "',"
        strSQL = strSQL & SS & "HappyoTime" & SE & "='" & Replace(mBuf.HappyoTime.Month _
                & mBuf.HappyoTime.Day _
                & mBuf.HappyoTime.Hour _
                & mBuf.HappyoTime.Minute, "'", "''") & "',"
        strSQL = strSQL & SS & "Umaban" & SE & "='" & Replace(mBuf.Umaban, "'", "''") & "',"
        strSQL = strSQL & SS & "Bamei" & SE & "='" & Replace(mBuf.Bamei, "'", "''") & "',"
        ' This last column leaves a trailing comma, which is cut off before the WHERE clause is
        ' appended. Quotes in every value are doubled, so a Bamei of O'B is written as 'O''B'.
        strSQL = strSQL & SS & "JiyuKubun" & SE & "='" & Replace(mBuf.JiyuKubun, "'", "''") & "',"
        '末尾の１文字をカット
        strSQL = Left(strSQL, Len(strSQL) - 1)
        'キー
        strSQL = strSQL & " WHERE " & SS & "Year" & SE & "='" & Replace(mBuf.id.Year, "'", "''") & "'"
        strSQL = strSQL & " AND " & SS & "MonthDay" & SE & "='" & Replace(mBuf.id.MonthDay, "'", "''") & "'"
        strSQL = strSQL & " AND " & SS & "JyoCD" & SE & "='" & Replace(mBuf.id.JyoCD, "'", "''") & "'"
        strSQL = strSQL & " AND " & SS & "Kaiji" & SE & "='" & Replace(mBuf.id.Kaiji, "'", "''") & "'"
        strSQL = strSQL & " AND " & SS & "Nichiji" & SE & "='" & Replace(mBuf.id.Nichiji, "'", "''") & "'"
        strSQL = strSQL & " AND " & SS & "RaceNum" & SE & "='" & Replace(mBuf.id.RaceNum, "'", "''") & "'"
        ' The row is overwritten only when its stored MakeDate text is less than or equal to the
        ' incoming one, so an equal value is also replaced. The key columns are Year, MonthDay,
        ' JyoCD, Kaiji, Nichiji, RaceNum and Umaban.
        strSQL = strSQL & " AND " & SS & "MakeDate" & SE & " <= '" & Replace(strMakeDate, "'", "''") & "'"
        strSQL = strSQL & " AND " & SS & "Umaban" & SE & "='" & Replace(mBuf.Umaban, "'", "''") & "'"

        ' If no row matches, nothing changes and UpdateDB still returns True.
        gCon.Execute(strSQL)

        gCon.CommitTrans()
        UpdateDB = True
ExitPoint:
        Exit Function
ErrorExit:
        ' A failure while building or executing the statement undoes the transaction, and Add then
        ' returns False.
        gCon.RollbackTrans()
        UpdateDB = False
        Resume ExitPoint
    End Function

End Class
