Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' The administrator menu (frm02Kanri) in JRA-VAN mode: the day and the period patrol over the sample JV-Data
''' (tests/JvData, loaded through the DataLab load), on a fresh administrator's drive (F_kanriDrive: the shipped
''' admin/ tree beside the exe, with the font link) and with 00kanri.id beside the exe. Behind the expiry check:
''' only 1R of each venue is read, 2R..12R are refused as for any user.
''' </summary>
Public Class KanriTests
    Implements IDisposable

    Private ReadOnly drive As String = TestApp.AdminDrive()
    Private ReadOnly refused As IEnumerable(Of String) = Enumerable.Repeat("Gold情報ファイルを更新してください。", 11)

    ' JRA-VAN mode as frm00Main_Load sets it up, the sample loaded and its meeting in narbase.dat; the
    ' administrator's drive made as tools/kanri.sh makes it and named in Jra.ini; 00kanri.id beside the exe.
    Public Sub New()
        JvTests.StartVan("KanriDrive=" & drive & vbCrLf)
        JvTests.LoadSample()

        File.WriteAllText(Path.Combine(F_myPath(), "00kanri.id"), "")
        Module6.subKanri()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Path.Combine(F_myPath(), "00kanri.id"))
        booKanri = False
    End Sub

    Private Shared Function Kanri() As frm02Kanri
        Return WindowsApplication1.My.MyProject.Forms.frm02Kanri
    End Function

    Private Function RanaCodes() As List(Of String)
        Return Query(drive & "/VB/JraSpAnalyzerGOLD/DB/JraRana.mdb", "SELECT * FROM T_Rana ORDER BY R_code", "R_code", "R_ana1")
    End Function

    <Fact>
    Public Sub DayPatrolWritesPagesPicturesPdfsAndTheLogOfTheRaceItCanRead()
        Dim day As String = drive & "/VB/JraSpAnalyzerGOLD/認証/261212/"
        Kanri().Show()
        Kanri().TextBox1.Text = "2026/12/12"
        Assert.Equal(refused.Concat({"巡回を完了"}),
                     TestApp.Answering(AddressOf Kanri().Button1.PerformClick, Enumerable.Repeat(CObj(DialogResult.OK), 12).ToArray()))
        Assert.Equal("巡回を完了", WindowsApplication1.My.MyProject.Forms.frm00Main.StatusLabel1.Text)

        ' PC and phone pages of 中山1R, the graph of each of its 8 runners, the day's index page
        Assert.Contains("ミナトノヒカリ", File.ReadAllText(day & "J06-1212-01R.html", Text.Encoding.GetEncoding("shift_jis")))
        Assert.Contains("<img src=""graphJ060108.jpg""", File.ReadAllText(day & "SP/J06_1212-01R.html"))
        Assert.Equal(8, Directory.GetFiles(day & "SP", "graphJ0601*.jpg").Length)
        Assert.Contains("<A href='J06-1212-01R.html'", File.ReadAllText(day & "jraindex.html", Text.Encoding.GetEncoding("shift_jis")))
        ' the venue PDF: cover with the legend, race card, graph
        Assert.Equal(3, New iTextSharp.text.pdf.PdfReader(day & "Jnakayama261212.pdf").NumberOfPages)
        ' the shop copies
        For Each f As String In {"Jnakayama1212.pdf", "Jnakayama1212-LastR.pdf", "IconJRA.jpeg", "ListZyo.txt"}
            Assert.True(File.Exists(drive & "/VB/Shop/pdfJra/" & f), f)
        Next
        Assert.Contains("12月12日(土)【JRA中山競馬】", File.ReadAllText(drive & "/VB/Shop/TwitterZenba/ZenbaOut.txt"))
        ' one T_Rana row per race, with the top-ranked runner; a second patrol of the day notices the day's
        ' folder, goes on and updates it
        Assert.Equal({"Ｊ中山202612121 6"}, RanaCodes())
        Kanri().Show()
        Kanri().TextBox1.Text = "2026/12/12"
        Assert.Equal("認証ディレクトリが存在します。",
                     TestApp.Answering(AddressOf Kanri().Button1.PerformClick, Enumerable.Repeat(CObj(DialogResult.OK), 13).ToArray()).First())
        Assert.Equal({"Ｊ中山202612121 6"}, RanaCodes())
    End Sub

    <Fact>
    Public Sub DayPatrolOfADayWithoutMeetingCompletes()
        Kanri().Show()
        Kanri().TextBox1.Text = "2026/12/19"
        Assert.Equal({"巡回を完了"}, TestApp.Answering(AddressOf Kanri().Button1.PerformClick, DialogResult.OK))
        Assert.True(File.Exists(drive & "/VB/JraSpAnalyzerGOLD/認証/261219/jraindex.html"))
    End Sub

    <Fact>
    Public Sub PeriodPatrolRunsEachMeetingDayWithoutAMessagePerDay()
        TestApp.AddRow(F_appPath() & "\narbase.dat", "INSERT INTO T_kaisai (Year, MonthDay, JyoCD, Kaiji, Nichiji) VALUES (?, ?, ?, ?, ?)", "2026", "1129", "05", "05", "08")

        Kanri().Show()
        Kanri().TextBox3.Text = "2026/11/01"
        Kanri().TextBox4.Text = "2026/12/31"
        Assert.Equal(refused.Concat(refused),
                     TestApp.Answering(AddressOf Kanri().Button2.PerformClick, Enumerable.Repeat(CObj(DialogResult.OK), 22).ToArray()))
        Assert.True(File.Exists(drive & "/VB/JraSpAnalyzerGOLD/認証/261129/Jtokyo261129.pdf"))
        Assert.True(File.Exists(drive & "/VB/JraSpAnalyzerGOLD/認証/261212/Jnakayama261212.pdf"))
        Assert.Equal(2, RanaCodes().Count)
    End Sub
    Private Shared Function Query(ByVal db As String, ByVal sql As String, ByVal ParamArray cols() As String) As List(Of String)
        Query = New List(Of String)
        Dim cn As New ADODB.Connection
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        Dim rs As New ADODB.Recordset
        rs.Open(sql, cn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        Do Until rs.EOF
            Query.Add(String.Join(" ", cols.Select(Function(c) If(TypeOf rs.Fields(c).Value Is Single, Format(rs.Fields(c).Value, "0.00"), CStr(rs.Fields(c).Value)))))
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()
    End Function

    <Fact>
    Public Sub GoldInfoFileIsBuiltFromTheYearsRaces()
        ' the master file's class mean times of the sample's two 東京 races, and its rows for those days
        Dim moto As String = drive & "/VB/NarTipsterGOLD/DB/motofile.mdb"
        Dim aveSql As String = "INSERT INTO T_avetime (A_zyo, A_class, A_kyori, A_siba, A_sin_kyu, A_time) VALUES ('05', ?, ?, 0, 0, ?)"
        TestApp.AddRow(moto, aveSql, "未勝利2歳", 1400, 86.0!)
        TestApp.AddRow(moto, aveSql, "未勝利2歳", 1600, 99.0!)
        For Each d As Date In {#11/22/2026#, #11/29/2026#}
            TestApp.AddRow(moto, "INSERT INTO T_sisuu (S_date, S_zyo, S_siba) VALUES (?, '05', 0)", d)
        Next

        Dim steps As New List(Of String)
        Kanri().Show()
        Kanri().cmbTarNen.Text = "2026"
        AddHandler Kanri().StatusLabel1.TextChanged, Sub(o, e) steps.Add(Left(Kanri().StatusLabel1.Text, 1))
        Assert.Empty(TestApp.Answering(AddressOf Kanri().Button3.PerformClick))
        Assert.Equal({"①", "②", "③", "④", "⑤"}, steps.Distinct().Take(5))
        Assert.Equal("complete!!", Kanri().StatusLabel1.Text)

        ' the races with results (中山 12/12 has none yet): mean time of 2nd-4th (99.5 99.7 99.9; 86.0 86.3 86.5)
        ' and its difference from the class mean; the day's variant is their mean
        Assert.Equal({"202605050602 99.70 0.70", "202605050801 86.27 0.27"},
                     Query(drive & "/VB/JraSpAnalyzerGOLD/DB/jra_data.mdb", "SELECT * FROM T_Rdata ORDER BY R_code", "R_code", "R_time", "R_sisuu"))
        Assert.Equal({"0.70 1 1", "0.27 2 1"},
                     Query(moto, "SELECT * FROM T_sisuu WHERE S_zyo = '05' AND S_siba = 0 ORDER BY S_date", "S_sisuu", "S_baba", "S_taisyo"))
        ' the Gold info file: the master stamped today, opening as a narbase database
        Dim nar As String = drive & "/VB/NarTipsterGOLD/情報ファイル/GOLD情報ファイル" & Format(Now, "yyMMdd") & ".nar"
        Assert.Equal({CStr(Today)}, Query(nar, "SELECT * FROM version", "newDate"))
        Assert.Empty(Query(nar, "SELECT * FROM T_kaisai", "Year"))
    End Sub

    <Fact>
    Public Sub GoldInfoFilePassesOverRacesWithoutRunnersOrClassMeanTime()
        ' 東京 11/29 has no runner rows; 東京 11/22's class has no mean time in the master file
        TestApp.AddRow(F_appPath() & "\JraVanDB.mdb", "DELETE FROM UMA_RACE WHERE MonthDay = ?", "1129")
        Kanri().Show()
        Kanri().cmbTarNen.Text = "2026"
        Assert.Empty(TestApp.Answering(AddressOf Kanri().Button3.PerformClick))
        Assert.Equal("complete!!", Kanri().StatusLabel1.Text)
        Assert.Equal({"202605050602 99.70"}, Query(drive & "/VB/JraSpAnalyzerGOLD/DB/jra_data.mdb", "SELECT * FROM T_Rdata WHERE R_time > 0", "R_code", "R_time"))
    End Sub

    <Fact>
    Public Sub GoldInfoFileOfLastYearHasItsLastMeetingDay()
        Dim year As String = CStr(Today.Year - 1)
        TestApp.AddRow(F_appPath() & "\JraVanDB.mdb", "INSERT INTO SCHEDULE (Year, MonthDay, JyoCD) VALUES (?, '1231', '05')", year)
        Kanri().Show()
        Kanri().cmbTarNen.Text = year
        Assert.Empty(TestApp.Answering(AddressOf Kanri().Button3.PerformClick))
        Assert.Equal(2, Query(drive & "/VB/NarTipsterGOLD/DB/motofile.mdb", "SELECT * FROM T_sisuu WHERE S_date = #" & year & "/12/31#", "S_siba").Count)
    End Sub
End Class
