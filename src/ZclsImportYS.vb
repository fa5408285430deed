''' <summary>
''' YS（開催スケジュール）を SCHEDULE テーブルに取り込む。無ければ挿入、有ればキーが同じ行を更新する。
''' </summary>
Friend Class ZclsImportYS
    Private mBuf As JVLink_Stluct.JV_YS_SCHEDULE
    Private mRS As ADODB.Recordset
    ''' <summary>
    ''' RaceNum is not among the keys, so there is one SCHEDULE row per combination of these five
    ''' values, not one per race.
    ''' </summary>
    Private Shared ReadOnly mKeys() As String = {"Year", "MonthDay", "JyoCD", "Kaiji", "Nichiji"}

    '初期化
    Public Sub New()
        mRS = New ADODB.Recordset
        ' Opened once and kept open for InsertRow, as in the other import classes.
        mRS.Open("SELECT * FROM SCHEDULE", gCon, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockPessimistic, -1)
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
            {"Kaiji", mBuf.id.Kaiji}, {"Nichiji", mBuf.id.Nichiji}, {"YoubiCD", mBuf.YoubiCD}}

        'DBに無ければ挿入、有れば更新
        If ZclsDBImport.InsertRow(mRS, cols) = False Then
            ' The insert is tried first and the update only if it fails; an update error leaves
            ' Add False, while an update that touches no row still ends in True.
            If Not ZclsDBImport.UpdateRow("SCHEDULE", cols, mKeys, strMakeDate) Then Exit Function
        End If
        Add = True
ExitPoint:
        Exit Function
ErrorExit:
        Add = False
        Resume ExitPoint
    End Function
End Class
