''' <summary>
''' JV-Data の1レコードをレコード種別IDごとの取込クラスに渡し、JraVanDB.mdb に書き込む。
''' New で gCon を JraVanDB.mdb に開く（ConnectDB）。
''' </summary>
Public Class ZclsDBImport
    ''' <summary>
    ''' Each field serves only one record type ID in SetData; all of them share gCon, and so share
    ''' the transactions that InsertRow and UpdateRow begin on it.
    ''' </summary>
    Private mRA As ZclsImportRA
    Private mSE As ZclsImportSE
    Private mYS As ZclsImportYS
    Private mAV As ZclsImportAV
    Private mCC As ZclsImportCC
    Private mBR As ZclsImportBR

    'レコード種別IDと取込テーブル
    Private Shared ReadOnly mTables(,) As String = {{"RA", "RACE"}, {"SE", "UMA_RACE"}, {"YS", "SCHEDULE"},
                                                     {"AV", "TORIKESI_JYOGAI"}, {"CC", "COURSE_CHANGE"}, {"BR", "SEISAN"}}

    Public Sub New()
        'データベースへ接続してから、各取込クラスがレコードセットを開く
        ConnectDB()
        mRA = New ZclsImportRA
        mSE = New ZclsImportSE
        mYS = New ZclsImportYS
        mAV = New ZclsImportAV
        mCC = New ZclsImportCC
        mBR = New ZclsImportBR
    End Sub

    'レコード種別IDで取込クラスを選び、書き込む
    Public Sub SetData(ByRef strBuf As String, ByVal lngBufSize As Integer)
        ' The first two characters are the record type ID; any other ID is dropped with no write
        ' and no error, and lngBufSize is passed on unchanged.
        Select Case Mid(strBuf, 1, 2)
            Case "RA"
                mRA.Add(strBuf, lngBufSize)
            Case "SE"
                mSE.Add(strBuf, lngBufSize)
            Case "YS"
                mYS.Add(strBuf, lngBufSize)
            Case "AV"
                mAV.Add(strBuf, lngBufSize)
            Case "CC"
                mCC.Add(strBuf, lngBufSize)
            Case "BR"
                mBR.Add(strBuf, lngBufSize)
        End Select
    End Sub

    '取込テーブルを空にする（""：すべて、レコード種別ID：そのテーブル）
    Public Sub ClearData(ByVal strRecordSpec As String)
        For i As Integer = 0 To mTables.GetUpperBound(0)
            ' An empty ID matches each of the six rows, so every table is emptied in turn; an ID
            ' not in mTables deletes nothing. Each DELETE runs on gCon outside any transaction
            ' opened here.
            If strRecordSpec = "" Or strRecordSpec = mTables(i, 0) Then
                gCon.Execute("DELETE FROM " & mTables(i, 1))
            End If
        Next
    End Sub

    ''' <summary>
    ''' 列名と値（cols(i, 0), cols(i, 1)）の行を rs に追加する。重複キーなどで失敗すれば False。
    ''' </summary>
    Friend Shared Function InsertRow(ByVal rs As ADODB.Recordset, ByVal cols(,) As String) As Boolean
        On Error GoTo ErrorExit
        ' Each row gets its own transaction, so a failed insert is rolled back on its own and the
        ' caller can then try UpdateRow with the same values.
        gCon.BeginTrans()
        rs.AddNew()
        For i As Integer = 0 To cols.GetUpperBound(0)
            ' Fields are found by name; a name that is not a column of rs raises and takes the
            ' ErrorExit path, just as a duplicate key does.
            rs.Fields(cols(i, 0)).Value = cols(i, 1)
        Next
        rs.Update()
        gCon.CommitTrans()
        InsertRow = True
ExitPoint:
        Exit Function
ErrorExit:
        InsertRow = False
        ' 保留中の AddNew を取り消して、次のレコードを受けられるようにする
        rs.CancelUpdate()
        gCon.RollbackTrans()
        Resume ExitPoint
    End Function

    ''' <summary>
    ''' キー列（keys）が同じ行を cols の値で更新する。保存済みの MakeDate が strMakeDate より新しい行は変えない。
    ''' </summary>
    Friend Shared Function UpdateRow(ByVal strTable As String, ByVal cols(,) As String, ByVal keys() As String, ByVal strMakeDate As String) As Boolean
        On Error GoTo ErrorExit
        Dim strSQL As String
        Dim cmd As ADODB.Command

        gCon.BeginTrans()
        cmd = New ADODB.Command
        cmd.ActiveConnection = gCon

        ' The statement becomes UPDATE t SET c1=?,...,cn=? WHERE MakeDate <= ? AND k1=? ..., with
        ' each column name between SS and SE. Parameters are appended in exactly this order
        ' because they bind to the ? marks by position. For example, 3 columns and keys {"Year"}
        ' give 3 + 1 + 1 = 5 parameters.
        strSQL = "UPDATE " & strTable & " SET "
        For i As Integer = 0 To cols.GetUpperBound(0)
            strSQL = strSQL & SS & cols(i, 0) & SE & "=?,"
            AddParam(cmd, cols(i, 1))
        Next
        '末尾の１文字をカット
        strSQL = Left(strSQL, Len(strSQL) - 1)
        strSQL = strSQL & " WHERE " & SS & "MakeDate" & SE & " <= ?"
        AddParam(cmd, strMakeDate)
        ' Keys are added in the order of keys, each only if cols has a column of that name; a key
        ' missing from cols adds no condition and so widens the update.
        For Each strKey As String In keys
            For i As Integer = 0 To cols.GetUpperBound(0)
                If cols(i, 0) = strKey Then
                    strSQL = strSQL & " AND " & SS & strKey & SE & "=?"
                    AddParam(cmd, cols(i, 1))
                End If
            Next
        Next

        cmd.CommandText = strSQL
        ' When the stored MakeDate is newer or no key matches, no row changes and the function
        ' still returns True.
        cmd.Execute()
        gCon.CommitTrans()
        UpdateRow = True
ExitPoint:
        Exit Function
ErrorExit:
        ' Any error, including one from Execute, undoes the transaction and returns False.
        gCon.RollbackTrans()
        UpdateRow = False
        Resume ExitPoint
    End Function

    Private Shared Sub AddParam(ByVal cmd As ADODB.Command, ByVal strValue As String)
        Dim lngSize As Integer = Len(strValue)
        ' Len of an empty value is 0, so the size is raised to 1 to keep it positive; every value
        ' is sent as adVarWChar text.
        If lngSize < 1 Then lngSize = 1
        cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, lngSize, strValue))
    End Sub
End Class
