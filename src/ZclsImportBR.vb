''' <summary>
''' Loads breeder records into the SEISAN table, adding a new row when it can and otherwise
''' overwriting the row stored for the same breeder. The constructor opens mRS over the table. Add
''' parses the raw text into mBuf and tries InsertDB, which appends a row through mRS. If that
''' fails, it calls UpdateDB, which builds an UPDATE statement from the same mBuf fields. Each write
''' runs in its own transaction on gCon. Close must be called to release mRS, because the terminate
''' routine does nothing.
''' </summary>
Class ZclsImportBR
    ''' <summary>
    ''' Holds the parsed record shared by InsertDB and UpdateDB. UpdateDB is public, so calling it
    ''' directly writes whatever record Add parsed last.
    ''' </summary>
    Private mBuf As JVLink_Stluct.JV_BR_BREEDER
    ''' <summary>
    ''' Used only by InsertDB to append rows. After Close sets it to Nothing, every insert fails, so
    ''' Add falls through to UpdateDB.
    ''' </summary>
    Private mRS As ADODB.Recordset
    Private Sub Class_Initialize_Renamed()
        ' Open errors are passed on to the caller, so no importer is left with mRS unopened.
        On Error GoTo L1

        Dim strSQL As String
        strSQL = "SELECT * FROM SEISAN"
        mRS = New ADODB.Recordset
        ' A forward-only cursor is enough because rows are only appended here, never browsed.
        mRS.Open(strSQL, gCon, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockOptimistic)

L0:
        Exit Sub

L1:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    Public Sub Close()
        mRS.Close()
        mRS = Nothing
    End Sub
    Private Sub Class_Terminate_Renamed()
        On Error GoTo L1

L0:
        Exit Sub

L1:
        Resume L0
    End Sub
    Public Overloads Function Add(ByRef strBuf As String, ByVal lngBufSize As Integer) As Boolean
        On Error GoTo L1
        Dim strDate As String
        mBuf.SetData(strBuf)

        ' Joins year, month and day with no separator or padding. InsertDB uses the same
        ' expression, so both paths store identical MakeDate text.
        strDate = mBuf.head.MakeDate.Year & mBuf.head.MakeDate.Month & mBuf.head.MakeDate.Day

        ' A failed insert falls back to an update, and a failed update returns False.
        If InsertDB() = False Then
            If Not UpdateDB(strDate) Then Exit Function
        End If

        Add = True
L0:
        Exit Function

L1:
        Add = False
        Resume L0
    End Function
    Private Function InsertDB() As Boolean
        On Error GoTo L1
        Dim i As Short
        Dim strTtl As String
        Dim j As Short

        strTtl = ""

        ' The transaction covers only this one AddNew/Update. The error handler rolls it back, so
        ' a failed insert leaves nothing behind before Add tries the update.
        gCon.BeginTrans()

        mRS.AddNew()
        mRS.Fields("RecordSpec").Value = mBuf.head.RecordSpec
        mRS.Fields("DataKubun").Value = mBuf.head.DataKubun
        mRS.Fields("MakeDate").Value = mBuf.head.MakeDate.Year & mBuf.head.MakeDate.Month & mBuf.head.MakeDate.Day

        mRS.Fields("BreederCode").Value = mBuf.BreederCode
        mRS.Fields("BreederName_Co").Value = mBuf.BreederName_Co
        mRS.Fields("BreederName").Value = mBuf.BreederName
        mRS.Fields("BreederNameKana").Value = mBuf.BreederNameKana
        mRS.Fields("BreederNameEng").Value = mBuf.BreederNameEng
        mRS.Fields("Address").Value = mBuf.Address

        ' Entry 0 fills the "H_" columns and entry 1 the "R_" columns. Column suffixes count from
        ' 1, so i = 1, j = 2 writes ChakuKaisu(2) into R_ChakuKaisu3.
        For i = 0 To 1
            With mBuf.HonRuikei(i)
                If i = 0 Then
                    strTtl = "H"
                End If
                If i = 1 Then
                    strTtl = "R"
                End If
                'マスタ更新
                mRS.Fields(strTtl & "_SetYear").Value = .SetYear
                mRS.Fields(strTtl & "_HonSyokinTotal").Value = .HonSyokinTotal
                mRS.Fields(strTtl & "_FukaSyokin").Value = .FukaSyokin
                For j = 0 To 5
                    mRS.Fields(strTtl & "_ChakuKaisu" & CStr(j + 1)).Value = .ChakuKaisu(j)
                Next
            End With
        Next

        mRS.Update()

        gCon.CommitTrans()
        InsertDB = True
L0:
        Exit Function

L1:
        InsertDB = False
        ' Discards the pending AddNew so the next call's AddNew starts from a clean recordset.
        mRS.CancelUpdate()
        gCon.RollbackTrans()
        Resume L0
    End Function
    Public Function UpdateDB(ByVal strMakeDate As String) As Boolean
        On Error GoTo L1
        Dim i As Short
        Dim strSQL As String

        gCon.BeginTrans()

        ' Every value is quoted as text with embedded single quotes doubled, so a name like
        ' O'Brien becomes O''Brien inside the literal.
        strSQL = "UPDATE SEISAN SET "
        strSQL = strSQL & SS & "RecordSpec" & SE & "='" & Replace(mBuf.head.RecordSpec, "'", "''") & "',"
        strSQL = strSQL & SS & "DataKubun" & SE & "='" & Replace(mBuf.head.DataKubun, "'", "''") & "',"
        strSQL = strSQL & SS & "MakeDate" & SE & "= '" & Replace(strMakeDate, "'", "''") & "',"
        strSQL = strSQL & SS & "BreederCode" & SE & "='" & Replace(mBuf.BreederCode, "'", "''") & "',"
        strSQL = strSQL & SS & "BreederName_Co" & SE & "='" & Replace(mBuf.BreederName_Co, "'", "''") & "',"
        strSQL = strSQL & SS & "BreederName" & SE & "='" & Replace(mBuf.BreederName, "'", "''") & "',"
        strSQL = strSQL & SS & "BreederNameKana" & SE & "='" & Replace(mBuf.BreederNameKana, "'", "''") & "',"
        strSQL = strSQL & SS & "BreederNameEng" & SE & "='" & Replace(mBuf.BreederNameEng, "'", "''") & "',"
        strSQL = strSQL & SS & "Address" & SE & "='" & Replace(mBuf.Address, "'", "''") & "',"
        With mBuf.HonRuikei(0)
            strSQL = strSQL & SS & "H_SetYear" & SE & "='" & Replace(.SetYear, "'", "''") & "',"
            strSQL = strSQL & SS & "H_HonSyokinTotal" & SE & "='" & Replace(.HonSyokinTotal, "'", "''") & "',"
            strSQL = strSQL & SS & "H_Fukasyokin" & SE & "='" & Replace(.FukaSyokin, "'", "''") & "',"
            For i = 0 To 5
                strSQL = strSQL & SS & "H_Chakukaisu" & i + 1 & SE & "='" & Replace(.ChakuKaisu(i), "'", "''") & "',"
            Next
        End With
        With mBuf.HonRuikei(1)
            strSQL = strSQL & SS & "R_SetYear" & SE & "='" & Replace(.SetYear, "'", "''") & "',"
            strSQL = strSQL & SS & "R_HonSyokinTotal" & SE & "='" & Replace(.HonSyokinTotal, "'", "''") & "',"
            strSQL = strSQL & SS & "R_Fukasyokin" & SE & "='" & Replace(.FukaSyokin, "'", "''") & "',"
            For i = 0 To 5
                strSQL = strSQL & SS & "R_Chakukaisu" & i + 1 & SE & "='" & Replace(.ChakuKaisu(i), "'", "''") & "',"
            Next
        End With
        ' Drops the comma left after the last SET item, R_Chakukaisu6.
        strSQL = Left(strSQL, Len(strSQL) - 1)

        strSQL = strSQL & " WHERE " & SS & "BreederCode" & SE & "='" & Replace(mBuf.BreederCode, "'", "''") & "'"
        ' Rows whose stored MakeDate is later than the incoming one are left untouched, so older
        ' data cannot overwrite newer data for the same BreederCode.
        strSQL = strSQL & " AND " & SS & "MakeDate" & SE & " <= '" & Replace(strMakeDate, "'", "''") & "'"

        ' A statement that matches no row raises no error, so UpdateDB still returns True and Add
        ' reports success.
        gCon.Execute(strSQL)

        gCon.CommitTrans()
        UpdateDB = True
L0:
        Exit Function

L1:
        ' Undoes the transaction. Resume then clears the error, so the caller sees False instead
        ' of an exception.
        gCon.RollbackTrans()
        UpdateDB = False
        Resume L0
    End Function
End Class
