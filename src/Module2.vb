''' <summary>
''' Holds the process-wide state the rest of the program shares: database connections, the current
''' race's attributes in the R_ fields, and per-horse past-race arrays in the U_ fields. The
''' two-dimensional U_ arrays are indexed first by horse and then by history slot. Most per-horse
''' arrays are dynamic and stay Nothing until setRedim sizes them, so setRedim must run before they
''' are written, and each later call discards everything they held. The connection string is built
''' when the module initialises, from F_appPath in Module5. ADO_dbOpen and ConnectDB in Module5 open
''' the connection objects declared here.
''' </summary>
Module Module2
    '=========================================================
    Public objCodeConv As Object
    Public booJraVan As Boolean

    Public gCon As ADODB.Connection
    '＝＝＝＝＝＝＞　SSっておそらく外部SS
    Public SS As String
    '＝＝＝＝＝＝＞　SEっておそらく外部SE
    Public SE As String
    Public strHtml As String

    ''' <summary>
    ''' Evaluated once, when the module is first touched, so the database path is fixed to the
    ''' JraVanDB.mdb file in the application-data folder that F_appPath returned at that moment.
    ''' </summary>
    Public strConnectString As String = _
    "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & _
    F_appPath() & "\JraVanDB.mdb" & ";" & _
    "Persist Security Info=True;Jet OLEDB:Database Password="

    ''' <summary>
    ''' All three are created unopened; ADO_dbOpen picks one by slot number 1, 2 or 3, sets its
    ''' connection string and opens it.
    ''' </summary>
    Public dbCon01 As ADODB.Connection = New ADODB.Connection
    Public dbCon02 As ADODB.Connection = New ADODB.Connection
    Public dbCon03 As ADODB.Connection = New ADODB.Connection

    ''' <summary>
    ''' VB array bounds are inclusive, so this is a fixed 601 by 61 grid; setRedim does not resize
    ''' it.
    ''' </summary>
    Public strMotoTxt(600, 60) As String
    ''' <summary>
    ''' Fixed at 3 by 31 cells and, like strMotoTxt, left untouched by setRedim.
    ''' </summary>
    Public Kaisai(2, 30) As String

    Public booKanri As Boolean
    Public booKigen As Boolean
    Public datVersion As Date
    Public booZyunkai As Boolean

    Public strZyoName() As String


    Public Const tarkikan As Long = 420

    Public R_date As Date
    Public R_zyo As String
    Public R_zyoCode As String
    Public R_zyo02 As String
    Public R_no As Integer
    Public R_code As String
    Public R_baba As Integer
    Public R_kyori As Integer
    Public R_name As String
    Public R_class As String
    Public R_tousuu As Integer
    Public R_syurui As Integer
    Public R_info As String
    Public R_siba As Integer
    Public R_class01 As String
    Public R_class02 As String
    Public R_class03 As String
    Public R_syougai As String '障害　” "枠なし  " - ”記以外障害あり)

    Public lngMaxRireki As Integer = 400

    '-----基本過去情報-----
    ' s = 馬固有情報
    Public U_no As Integer
    ''' <summary>
    ''' After setRedim(Tousuu, Rireki) every two-dimensional U_ array runs from 0 to Tousuu on the
    ''' horse axis and from 0 to Rireki on the history axis.
    ''' </summary>
    Public U_date(,) As Date '経過日数
    Public U_zyo(,) As String '場所
    Public U_zyoCode(,) As String '場所コード
    Public U_rno(,) As Integer 'Ｒクラス番号
    Public U_rname(,) As String 'Ｒクラス
    Public U_name() As String
    Public U_KettoNum() As String
    Public U_seirei() As String
    Public U_chichi() As String
    Public U_haha() As String
    Public U_hahachichi(,) As String
    Public U_hada() As String
    Public U_banusi(,) As String '馬主
    Public U_bokuzyo(,) As String '牧場
    Public U_kyusya(,) As String '厩舎
    Public U_url() As String '危険な馬

    Public U_kaku(,) As String '格
    Public U_kyori(,) As Integer  '距離
    Public U_tenki(,) As String '天気
    Public U_baba(,) As Integer '馬場
    Public U_zyo02(,) As String '場所2
    Public U_waku(,) As Integer '枠
    Public U_no02(,) As Integer '馬番２
    Public U_ninki(,) As Integer '人気
    Public U_cyaku(,) As Integer '着順
    Public U_tousuu(,) As Integer '頭数
    Public U_time(,) As Single 'タイム
    Public U_cyakusa(,) As Single '着差
    Public U_3f(,) As Single '上がり (後3ハロンの合計)
    Public U_taizyu(,) As Integer '馬体重
    Public U_zougen(,) As Integer '増減
    Public U_kisyu(,) As String '騎手
    Public U_hutan(,) As Single '負担重量
    Public U_cyoukyou(,) As String '調教師
    Public U_sisuu(,) As Single '指数
    Public U_sisuu3f(,) As Single
    Public U_sisuu02(,) As Single
    Public U_babasa(,) As Single '馬場差
    Public U_babasaHan(,) As Boolean '馬場差反り
    Public U_siba(,) As Integer '芝ダート 内,外
    Public U_chigai(,) As String '表記違い
    Public U_sizyo(,) As String '事情
    Public U_naiko(,) As String '内容（騎手変更）
    Public U_RaceCount(,) As Integer
    Public U_syozoku(,) As String
    Public U_kyakusitu(,) As String '脚質
    Public U_file(,) As Boolean '追加
    Public U_kankaku(,) As Integer '初出走からの経過週数 - 日数に修正(20111117)
    Public U_AveTime(,) As Single

    Public senkoSisuu() As Single
    Public corSisuu(,) As Single

    '-----調教関連-----
    Public U_winba(,) As String

    '--------------------------------------------------------------------------------
    Public U_tuka(,,) As Integer '１調教回数（東西、ジョッキ）　２月ー1年前　
    ' a = 馬固有情報
    Public spAve(,) As Single ' 直近過去SP値平均
    ''' <summary>
    ''' setRedim gives these per-horse statistics a second dimension of 0 to 1, so each horse holds
    ''' exactly two values.
    ''' </summary>
    Public spMax(,) As Single '　あり＝＝２００４１３２７
    Public spAve02(,) As Single '　SP値を考慮する速い馬場でのタイム平均（500m指数除く）
    Public spMax02(,) As Single '　あり　ここには逸走が入ったりします
    Public spMax03(,) As Single '　これもあり
    Public spRecent(,) As Single
    Public anaSenkou(,) As Single '穴馬選考用　速い競馬先行率　
    ''' <summary>
    ''' Sized horse by horse by two in setRedim, so it keeps two values for every ordered pair of
    ''' horses, and its size grows with the square of the field.
    ''' </summary>
    Public anaTaisen(,,) As Integer
    Public kinSpAve(,) As Single 'マジック用1
    Public kinSpAve02(,) As Single 'マジック用1
    Public zen5SpAve02(,) As Single 'デプス用　前5走平均
    Public anaSisuu() As Single
    Public anaSisuu02() As Single
    Public baseSisuu As Single
    Public sirusi() As String

    'For leg train
    Public winRitu() As Single '１年勝率　
    Public renRitu() As Single  '　1年連対率
    'For Play back
    Public Zyuni(,) As Integer
    Public Tekisei(,) As Single

    '--- Series x
    Public lngOrigin As Single
    Public GraphShift As Integer
    Public graphX() As Single

    Public nowUno As Integer ' 現在の馬Ｎｏ　
    Public intFrmWidth As Integer
    Public intFrmHeight As Integer
    Public intFrmState As Integer


    '2011-08-06 LEGの場所情報については、コードで記されるとは限らない。
    '2011-09-10 コードで検索となると、からんでくるのはプログラム側での変更点が多いため今回の改修からは外す
    Public convZyo(10) As String

    ''' <summary>
    ''' ReDim without Preserve reallocates every listed array and clears its contents. For example,
    ''' setRedim(18, 400) makes U_time 19 by 401, U_tuka 19 by 6 by 401 and anaTaisen 19 by 19 by 2.
    ''' Arrays not listed here, such as U_banusi, U_hahachichi, U_chigai, U_RaceCount and U_file,
    ''' keep whatever size they already had.
    ''' </summary>
    Public Sub setRedim(ByVal Tousuu As Integer, ByVal Rireki As Integer)
        ' Resets the race head count and places the current-horse cursor on 1. Index 0 is still
        ' allocated in every array, but the cursor starts past it.
        R_tousuu = 0
        nowUno = 1

        ReDim U_date(Tousuu, Rireki)
        ReDim U_zyo(Tousuu, Rireki)
        ReDim U_zyoCode(Tousuu, Rireki)
        ReDim U_rno(Tousuu, Rireki)
        ReDim U_rname(Tousuu, Rireki)

        ReDim U_KettoNum(Tousuu)

        ReDim U_kaku(Tousuu, Rireki)
        ReDim U_kyori(Tousuu, Rireki)
        ReDim U_tenki(Tousuu, Rireki)
        ReDim U_baba(Tousuu, Rireki)
        ReDim U_zyo02(Tousuu, Rireki)
        ReDim U_waku(Tousuu, Rireki)
        ReDim U_no02(Tousuu, Rireki)
        ReDim U_ninki(Tousuu, Rireki)
        ReDim U_cyaku(Tousuu, Rireki)
        ReDim U_tousuu(Tousuu, Rireki)
        ReDim U_time(Tousuu, Rireki)
        ReDim U_cyakusa(Tousuu, Rireki)
        ReDim U_3f(Tousuu, Rireki)
        ReDim U_taizyu(Tousuu, Rireki)
        ReDim U_zougen(Tousuu, Rireki)
        ReDim U_kisyu(Tousuu, Rireki)
        ReDim U_hutan(Tousuu, Rireki)
        ReDim U_cyoukyou(Tousuu, Rireki)
        ReDim U_sisuu(Tousuu, Rireki)
        ReDim U_sisuu3f(Tousuu, Rireki)
        ReDim U_sisuu02(Tousuu, Rireki)
        ReDim U_babasa(Tousuu, Rireki)
        ReDim U_babasaHan(Tousuu, Rireki)
        ReDim U_AveTime(Tousuu, Rireki)
        ReDim U_winba(Tousuu, Rireki)

        ReDim U_siba(Tousuu, Rireki)
        ReDim U_syozoku(Tousuu, Rireki)
        ReDim U_kyakusitu(Tousuu, Rireki)
        ReDim U_kankaku(Tousuu, Rireki)

        ReDim U_url(Tousuu)
        ReDim U_seirei(Tousuu)
        ReDim U_chichi(Tousuu)
        ReDim U_haha(Tousuu)
        ReDim U_hada(Tousuu)
        ReDim U_name(Tousuu)

        ' The middle axis runs from 0 to 5, giving six counters per horse for each history slot.
        ReDim U_tuka(Tousuu, 5, Rireki)

        ReDim spAve(Tousuu, 1)
        ReDim spMax(Tousuu, 1)
        ReDim spAve02(Tousuu, 1)
        ReDim spMax02(Tousuu, 1)
        ReDim spMax03(Tousuu, 1)
        ReDim spRecent(Tousuu, 1)
        ReDim anaSenkou(Tousuu, 1)
        ReDim anaTaisen(Tousuu, Tousuu, 1)
        ReDim kinSpAve(Tousuu, 1)
        ReDim kinSpAve02(Tousuu, 1)
        ReDim zen5SpAve02(Tousuu, 1)
        ReDim senkoSisuu(Tousuu)
        ReDim corSisuu(Tousuu, 1)
        ReDim anaSisuu(Tousuu)
        ReDim anaSisuu02(Tousuu)
        ReDim sirusi(Tousuu)
        ReDim winRitu(Tousuu)
        ReDim renRitu(Tousuu)

        ' Tekisei always has eight columns per horse. graphX follows only the history depth. Zyuni
        ' is a fixed 8 by 2 no matter how many horses there are.
        ReDim Tekisei(Tousuu, 7)
        ReDim graphX(Rireki)
        ReDim Zyuni(7, 1)




    End Sub

End Module
