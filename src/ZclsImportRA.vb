''' <summary>
''' RA（レース詳細）を RACE テーブルに取り込む。無ければ挿入、有ればキーが同じ行を更新する。
''' </summary>
Friend Class ZclsImportRA
    ''' <summary>
    ''' One buffer is reused for every record and refilled by SetData on each Add.
    ''' </summary>
    Private mBuf As JVLink_Stluct.JV_RA_RACE
    Private mRS As ADODB.Recordset
    ''' <summary>
    ''' UpdateRow looks these names up in cols to build its WHERE, so each must match a column name
    ''' exactly; together they select the one RACE row that a record replaces.
    ''' </summary>
    Private Shared ReadOnly mKeys() As String = {"Year", "MonthDay", "JyoCD", "Kaiji", "Nichiji", "RaceNum"}

    '初期化
    Public Sub New()
        mRS = New ADODB.Recordset
        ' The recordset stays open for the life of the object and receives every insert through
        ' InsertRow; gCon must already be open, which ZclsDBImport.New ensures by calling
        ' ConnectDB first.
        mRS.Open("SELECT * FROM RACE", gCon, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockPessimistic, -1)
    End Sub

    'レコードをセットして書き込む
    Public Function Add(ByRef strBuf As String, ByVal lngBufSize As Integer) As Boolean
        On Error GoTo ErrorExit
        mBuf.SetData(strBuf)
        'YYYY+MM+DD
        Dim strMakeDate As String = mBuf.head.MakeDate.Year & mBuf.head.MakeDate.Month & mBuf.head.MakeDate.Day
        Dim cols(,) As String = {
            {"RecordSpec", mBuf.head.RecordSpec}, {"DataKubun", mBuf.head.DataKubun}, {"MakeDate", strMakeDate},
            {"Year", mBuf.id.Year}, {"MonthDay", mBuf.id.MonthDay}, {"JyoCD", mBuf.id.JyoCD},
            {"Kaiji", mBuf.id.Kaiji}, {"Nichiji", mBuf.id.Nichiji}, {"RaceNum", mBuf.id.RaceNum},
            {"Ryakusyo10", mBuf.Ryakusyo10}, {"Ryakusyo6", mBuf.Ryakusyo6}, {"GradeCD", mBuf.GradeCD},
            {"SyubetuCD", mBuf.SyubetuCD}, {"KigoCD", mBuf.KigoCD}, {"JyuryoCD", mBuf.JyuryoCD},
            {"JyokenCD1", mBuf.JyokenCD(0)}, {"JyokenCD2", mBuf.JyokenCD(1)}, {"JyokenCD3", mBuf.JyokenCD(2)},
            {"JyokenCD4", mBuf.JyokenCD(3)}, {"JyokenCD5", mBuf.JyokenCD(4)},
            {"Kyori", mBuf.Kyori}, {"TrackCD", mBuf.TrackCD}, {"HassoTime", mBuf.HassoTime},
            {"TorokuTosu", mBuf.TorokuTosu}, {"SyussoTosu", mBuf.SyussoTosu}, {"NyusenTosu", mBuf.NyusenTosu},
            {"SibaBabaCD", mBuf.SibaBabaCD}, {"DirtBabaCD", mBuf.DirtBabaCD}}

        'DBに無ければ挿入、有れば更新
        If ZclsDBImport.InsertRow(mRS, cols) = False Then
            ' A failed insert, such as one with a duplicate key, falls back to an update of the
            ' row with the same keys; if that fails too, Exit Function leaves Add at its default
            ' False.
            If Not ZclsDBImport.UpdateRow("RACE", cols, mKeys, strMakeDate) Then Exit Function
        End If
        ' Also reached when the update changed nothing because the stored row has a newer
        ' MakeDate.
        Add = True
ExitPoint:
        Exit Function
ErrorExit:
        Add = False
        Resume ExitPoint
    End Function
End Class
