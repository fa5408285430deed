' Stands in for the JV-Data record structures of the JRA-VAN Data Lab. SDK (JVLink_Stluct). Each
' structure's SetData cuts the fields out of one record by the byte positions (1-based, Shift-JIS)
' of the JV-Data specification. Only the records and fields the program reads are here.
Imports System.Text

''' <summary>
''' Each SetData turns the record string into Shift-JIS bytes once and passes that one array to the
''' nested header, key and date structures, so every position counts bytes of the whole record and a
''' full-width character takes two. MidB clips a range that runs past the end of the array, so a
''' short record leaves the later fields shortened or empty rather than failing: for a 10-byte
''' array, MidB(b, 9, 4) gives bytes 9 and 10, and MidB(b, 11, 2) gives an empty string. Arrays such
''' as JyokenCD are made anew on each call, so values from an earlier record are not kept.
''' </summary>
Public Class JVLink_Stluct

    Private Shared ReadOnly SJIS As Encoding = Encoding.GetEncoding(932)

    ' レコードを Shift-JIS のバイト列にする
    Private Shared Function ToBytes(ByVal strBuf As String) As Byte()
        Return SJIS.GetBytes(strBuf)
    End Function

    ' バイト位置 pos（1始まり）から len バイトを文字列にする
    Private Shared Function MidB(ByVal b() As Byte, ByVal pos As Integer, ByVal len As Integer) As String
        If pos > b.Length Then Return ""
        If pos - 1 + len > b.Length Then len = b.Length - pos + 1
        Return SJIS.GetString(b, pos - 1, len)
    End Function

    '年月日
    Public Structure YMD
        Public Year As String
        Public Month As String
        Public Day As String
        Public Sub SetData(ByVal b() As Byte, ByVal pos As Integer)
            Year = MidB(b, pos, 4)
            Month = MidB(b, pos + 4, 2)
            Day = MidB(b, pos + 6, 2)
        End Sub
    End Structure

    '月日時分
    Public Structure MDHM
        Public Month As String
        Public Day As String
        Public Hour As String
        Public Minute As String
        Public Sub SetData(ByVal b() As Byte, ByVal pos As Integer)
            Month = MidB(b, pos, 2)
            Day = MidB(b, pos + 2, 2)
            Hour = MidB(b, pos + 4, 2)
            Minute = MidB(b, pos + 6, 2)
        End Sub
    End Structure

    'レコードヘッダ（1-11）
    Public Structure RECORD_ID
        Public RecordSpec As String     'レコード種別ID
        Public DataKubun As String      'データ区分
        Public MakeDate As YMD          'データ作成年月日
        Public Sub SetData(ByVal b() As Byte)
            RecordSpec = MidB(b, 1, 2)
            DataKubun = MidB(b, 3, 1)
            MakeDate.SetData(b, 4)
        End Sub
    End Structure

    'レースキー（12-27）
    Public Structure RACE_ID
        Public Year As String           '開催年
        Public MonthDay As String       '開催月日
        Public JyoCD As String          '競馬場コード
        Public Kaiji As String          '開催回
        Public Nichiji As String        '開催日目
        Public RaceNum As String        'レース番号
        Public Sub SetData(ByVal b() As Byte)
            Year = MidB(b, 12, 4)
            MonthDay = MidB(b, 16, 4)
            JyoCD = MidB(b, 20, 2)
            Kaiji = MidB(b, 22, 2)
            Nichiji = MidB(b, 24, 2)
            RaceNum = MidB(b, 26, 2)
        End Sub
    End Structure

    '開催キー（12-25）
    Public Structure RACE_ID2
        Public Year As String
        Public MonthDay As String
        Public JyoCD As String
        Public Kaiji As String
        Public Nichiji As String
        Public Sub SetData(ByVal b() As Byte)
            Year = MidB(b, 12, 4)
            MonthDay = MidB(b, 16, 4)
            JyoCD = MidB(b, 20, 2)
            Kaiji = MidB(b, 22, 2)
            Nichiji = MidB(b, 24, 2)
        End Sub
    End Structure

    'RA レース詳細（1272バイト）
    Public Structure JV_RA_RACE
        Public head As RECORD_ID
        Public id As RACE_ID
        Public Ryakusyo10 As String     '競走名略称10文字
        Public Ryakusyo6 As String      '競走名略称6文字
        Public GradeCD As String        'グレードコード
        Public SyubetuCD As String      '競走種別コード
        Public KigoCD As String         '競走記号コード
        Public JyuryoCD As String       '重量種別コード
        Public JyokenCD() As String     '競走条件コード（2歳,3歳,4歳,5歳以上,最若年）
        Public Kyori As String          '距離
        Public TrackCD As String        'トラックコード
        Public HassoTime As String      '発走時刻
        Public TorokuTosu As String     '登録頭数
        Public SyussoTosu As String     '出走頭数
        Public NyusenTosu As String     '入線頭数
        Public SibaBabaCD As String     '芝馬場状態コード
        Public DirtBabaCD As String     'ダート馬場状態コード
        Public Sub SetData(ByRef strBuf As String)
            Dim b() As Byte = ToBytes(strBuf)
            head.SetData(b)
            id.SetData(b)
            Ryakusyo10 = MidB(b, 573, 20)
            Ryakusyo6 = MidB(b, 593, 12)
            GradeCD = MidB(b, 615, 1)
            SyubetuCD = MidB(b, 617, 2)
            KigoCD = MidB(b, 619, 3)
            JyuryoCD = MidB(b, 622, 1)
            ReDim JyokenCD(4)
            For i As Integer = 0 To 4
                JyokenCD(i) = MidB(b, 623 + 3 * i, 3)
            Next
            Kyori = MidB(b, 698, 4)
            TrackCD = MidB(b, 706, 2)
            HassoTime = MidB(b, 874, 4)
            TorokuTosu = MidB(b, 882, 2)
            SyussoTosu = MidB(b, 884, 2)
            NyusenTosu = MidB(b, 886, 2)
            SibaBabaCD = MidB(b, 889, 1)
            DirtBabaCD = MidB(b, 890, 1)
        End Sub
    End Structure

    'SE 馬毎レース情報（555バイト）
    Public Structure JV_SE_RACE_UMA
        Public head As RECORD_ID
        Public id As RACE_ID
        Public Wakuban As String        '枠番
        Public Umaban As String         '馬番
        Public KettoNum As String       '血統登録番号
        Public Bamei As String          '馬名
        Public SexCD As String          '性別コード
        Public Barei As String          '馬齢
        Public Futan As String          '負担重量（0.1kg）
        Public KisyuRyakusyo As String  '騎手名略称
        Public BaTaijyu As String       '馬体重
        Public NyusenJyuni As String    '入線順位
        Public KakuteiJyuni As String   '確定着順
        Public Time As String           '走破タイム（9分99秒9）
        Public JyuniC() As String       '1～4コーナーでの順位
        Public Ninki As String          '単勝人気順
        Public HaronTimeL3 As String    '後3ハロンタイム
        Public TimeDiff As String       'タイム差（符号+99秒9）
        Public Sub SetData(ByRef strBuf As String)
            Dim b() As Byte = ToBytes(strBuf)
            head.SetData(b)
            id.SetData(b)
            Wakuban = MidB(b, 28, 1)
            Umaban = MidB(b, 29, 2)
            KettoNum = MidB(b, 31, 10)
            Bamei = MidB(b, 41, 36)
            SexCD = MidB(b, 79, 1)
            Barei = MidB(b, 83, 2)
            Futan = MidB(b, 289, 3)
            KisyuRyakusyo = MidB(b, 307, 8)
            BaTaijyu = MidB(b, 325, 3)
            NyusenJyuni = MidB(b, 333, 2)
            KakuteiJyuni = MidB(b, 335, 2)
            Time = MidB(b, 339, 4)
            ReDim JyuniC(3)
            For i As Integer = 0 To 3
                JyuniC(i) = MidB(b, 352 + 2 * i, 2)
            Next
            Ninki = MidB(b, 364, 2)
            HaronTimeL3 = MidB(b, 391, 3)
            TimeDiff = MidB(b, 532, 4)
        End Sub
    End Structure

    'YS 開催スケジュール（382バイト）
    Public Structure JV_YS_SCHEDULE
        Public head As RECORD_ID
        Public id As RACE_ID2
        Public YoubiCD As String        '曜日コード
        Public Sub SetData(ByRef strBuf As String)
            Dim b() As Byte = ToBytes(strBuf)
            head.SetData(b)
            id.SetData(b)
            YoubiCD = MidB(b, 26, 1)
        End Sub
    End Structure

    'AV 出走取消・競走除外（78バイト）
    Public Structure JV_AV_INFO
        Public head As RECORD_ID
        Public id As RACE_ID
        Public HappyoTime As MDHM       '発表月日時分
        Public Umaban As String         '馬番
        Public Bamei As String          '馬名
        Public JiyuKubun As String      '事由区分
        Public Sub SetData(ByRef strBuf As String)
            Dim b() As Byte = ToBytes(strBuf)
            head.SetData(b)
            id.SetData(b)
            HappyoTime.SetData(b, 28)
            Umaban = MidB(b, 36, 2)
            Bamei = MidB(b, 38, 36)
            JiyuKubun = MidB(b, 74, 3)
        End Sub
    End Structure

    'コース変更の距離・トラック
    Public Structure CC_INFO
        Public Kyori As String          '距離
        Public TruckCd As String        'トラックコード
    End Structure

    'CC コース変更（49バイト）
    Public Structure JV_CC_INFO
        Public head As RECORD_ID
        Public id As RACE_ID
        Public HappyoTime As MDHM       '発表月日時分
        Public CCInfoAfter As CC_INFO   '変更後
        Public CCInfoBefore As CC_INFO  '変更前
        Public JiyuCd As String         '事由区分
        Public Sub SetData(ByRef strBuf As String)
            Dim b() As Byte = ToBytes(strBuf)
            head.SetData(b)
            id.SetData(b)
            HappyoTime.SetData(b, 28)
            CCInfoAfter.Kyori = MidB(b, 36, 4)
            CCInfoAfter.TruckCd = MidB(b, 40, 2)
            CCInfoBefore.Kyori = MidB(b, 42, 4)
            CCInfoBefore.TruckCd = MidB(b, 46, 2)
            JiyuCd = MidB(b, 48, 1)
        End Sub
    End Structure

    '本年・累計成績情報（60バイト）
    Public Structure SEI_RUIKEI_INFO
        Public SetYear As String        '設定年
        Public HonSyokinTotal As String '本賞金合計
        Public FukaSyokin As String      '付加賞金合計
        Public ChakuKaisu() As String   '1着～5着,着外回数
        Public Sub SetData(ByVal b() As Byte, ByVal pos As Integer)
            SetYear = MidB(b, pos, 4)
            HonSyokinTotal = MidB(b, pos + 4, 10)
            FukaSyokin = MidB(b, pos + 14, 10)
            ReDim ChakuKaisu(5)
            For i As Integer = 0 To 5
                ChakuKaisu(i) = MidB(b, pos + 24 + 6 * i, 6)
            Next
        End Sub
    End Structure

    'BR 生産者マスタ（545バイト）
    Public Structure JV_BR_BREEDER
        Public head As RECORD_ID
        Public BreederCode As String    '生産者コード
        Public BreederName_Co As String '生産者名(法人格有)
        Public BreederName As String    '生産者名(法人格無)
        Public BreederNameKana As String '生産者名半角ｶﾅ
        Public BreederNameEng As String '生産者名欧字
        Public Address As String        '生産者住所自治省名
        Public HonRuikei() As SEI_RUIKEI_INFO '本年・累計
        Public Sub SetData(ByRef strBuf As String)
            Dim b() As Byte = ToBytes(strBuf)
            head.SetData(b)
            BreederCode = MidB(b, 12, 8)
            BreederName_Co = MidB(b, 20, 72)
            BreederName = MidB(b, 92, 72)
            BreederNameKana = MidB(b, 164, 72)
            BreederNameEng = MidB(b, 236, 168)
            Address = MidB(b, 404, 20)
            ReDim HonRuikei(1)
            For i As Integer = 0 To 1
                HonRuikei(i).SetData(b, 424 + 60 * i)
            Next
        End Sub
    End Structure

End Class
