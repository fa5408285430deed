''' <summary>
''' SE（馬毎レース情報）を UMA_RACE テーブルに取り込む。無ければ挿入、有ればキーが同じ行を更新する。
''' </summary>
Friend Class ZclsImportSE
    ''' <summary>
    ''' The same instance serves every SE record and is refilled by SetData on each Add.
    ''' </summary>
    Private mBuf As JVLink_Stluct.JV_SE_RACE_UMA
    Private mRS As ADODB.Recordset
    ' 馬番確定前（出走馬名表）は馬番が "00" なので、馬は血統登録番号で区別する
    Private Shared ReadOnly mKeys() As String = {"Year", "MonthDay", "JyoCD", "Kaiji", "Nichiji", "RaceNum", "KettoNum"}

    '初期化
    Public Sub New()
        mRS = New ADODB.Recordset
        ' Opened once on UMA_RACE and kept open; InsertRow adds each new horse row through it.
        mRS.Open("SELECT * FROM UMA_RACE", gCon, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockPessimistic, -1)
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
            {"Wakuban", mBuf.Wakuban}, {"Umaban", mBuf.Umaban}, {"KettoNum", mBuf.KettoNum},
            {"Bamei", mBuf.Bamei}, {"SexCD", mBuf.SexCD}, {"Barei", mBuf.Barei}, {"Futan", mBuf.Futan},
            {"KisyuRyakusyo", mBuf.KisyuRyakusyo}, {"BaTaijyu", mBuf.BaTaijyu},
            {"NyusenJyuni", mBuf.NyusenJyuni}, {"KakuteiJyuni", mBuf.KakuteiJyuni}, {"Time", mBuf.Time},
            {"Jyuni1c", mBuf.JyuniC(0)}, {"Jyuni2c", mBuf.JyuniC(1)}, {"Jyuni3c", mBuf.JyuniC(2)},
            {"Jyuni4c", mBuf.JyuniC(3)}, {"Ninki", mBuf.Ninki}, {"HaronTimeL3", mBuf.HaronTimeL3},
            {"TimeDiff", mBuf.TimeDiff}}

        'DBに無ければ挿入、有れば更新
        If ZclsDBImport.InsertRow(mRS, cols) = False Then
            ' Umaban is not a key, so a later record for the same horse in the same race updates
            ' its row, Umaban included; if that update also fails, Add stays False.
            If Not ZclsDBImport.UpdateRow("UMA_RACE", cols, mKeys, strMakeDate) Then Exit Function
        End If
        ' Also reached when the update matched no row.
        Add = True
ExitPoint:
        Exit Function
ErrorExit:
        Add = False
        Resume ExitPoint
    End Function
End Class
