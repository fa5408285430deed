Imports System.Text

''' <summary>
''' JRA-VAN mode: the DataLab load (JV-Link stand-in serving tests/JvData) into JraVanDB.mdb, reading
''' 1R of the sample day from it, and the database initialisation. Behind the expiry check.
''' </summary>
Public Class JvTests

    ' A fresh app folder in JRA-VAN mode (and the Jra.ini lines given), set up as frm00Main_Load sets it up.
    Friend Shared Sub StartVan(Optional ByVal ini As String = "")
        TestApp.Fresh()
        File.WriteAllText(Module5.F_appPath() & "\Jra.ini", "[SpAnalyzer]" & vbCrLf & "Site=VAN" & vbCrLf & ini)
        ' Module2 builds this once per process; the program has one app folder, the tests one per test.
        Module2.strConnectString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & Module5.F_appPath() & "\JraVanDB.mdb;Persist Security Info=True;Jet OLEDB:Database Password="
        Environment.SetEnvironmentVariable("JVLINK_DATA_DIR", Sample("JvData"))
        Module6.modVanHantei()
        Module6.subSetConst()
        Module6.subSetKigen()
    End Sub

    ' The DataLab load of the sample, and its meeting, mean times and track variants in narbase.dat.
    Friend Shared Sub LoadSample()
        TestApp.Answering(AddressOf Module25.modLoadDataLab, DialogResult.OK)
        Dim cn As ADODB.Connection = Open("narbase.dat")
        For Each sql As String In File.ReadAllLines(Sample("JvNarbase.sql"))
            If sql.StartsWith("INSERT") Then cn.Execute(sql)
        Next
        cn.Close()
    End Sub

    Private Shared Function Open(ByVal db As String) As ADODB.Connection
        Open = New ADODB.Connection
        Open.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Module5.F_appPath() & "\" & db)
    End Function

    Private Shared Function Count(ByVal db As String, ByVal sql As String) As Integer
        Dim cn As ADODB.Connection = Open(db)
        Dim rs As New ADODB.Recordset
        rs.Open(sql, cn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        Count = rs.RecordCount
        rs.Close()
        cn.Close()
    End Function

    <Fact>
    Public Sub DataLabLoadImportsTheFilesAndASecondLoadIsNewest()
        StartVan()
        Assert.Equal({"読込を完了しました"}, TestApp.Answering(AddressOf Module25.modLoadDataLab, DialogResult.OK))
        Assert.Equal(3, Count("JraVanDB.mdb", "SELECT * FROM RACE"))
        Assert.Equal(24, Count("JraVanDB.mdb", "SELECT * FROM UMA_RACE"))
        Assert.Equal(4, Count("JraVanDB.mdb", "SELECT * FROM SCHEDULE"))
        Assert.Equal(1, Count("kaisai.mdb", "SELECT * FROM kaisai WHERE Year02 = '2026' AND MonthDay = '1212' AND JyoCD = '06'"))

        Assert.Equal({"データは最新です。-1", "読込を完了しました"},
                     TestApp.Answering(AddressOf Module25.modLoadDataLab, DialogResult.OK, DialogResult.OK))
    End Sub

    <Fact>
    Public Sub ReadingRace1FillsRunnersHistoriesAndIndexes()
        StartVan()
        LoadSample()

        Assert.True(Module26.funRaceReadJRA("中山", #12/12/2026#, 1))
        Assert.Equal(8, R_tousuu)
        Assert.Equal("ミナトノヒカリ", U_name(1))
        Assert.True(U_zyo(8, 1) = "")                   ' first start: no past run
        ' runner 2 ran twice, newest first, with the race's distance and the runner's time
        Assert.Equal(#11/29/2026#, U_date(2, 1))
        Assert.Equal(#11/22/2026#, U_date(2, 2))
        Assert.Equal(1400, U_kyori(2, 1))
        Assert.Equal(86.0!, U_time(2, 1))
        ' runner 3 won 2026/11/22 東京 ダ1600 in 1:39.2 (mean 99.5, variant -0.4, 55kg)
        Assert.Equal(1, U_cyaku(3, 1))
        Assert.Equal(68.81!, U_sisuu(3, 1), 2)

        ' runner 2 with more runs than the history holds (one a year since 1601) keeps its newest
        Dim cn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & F_appPath() & "\JraVanDB.mdb")
        cn.Open()
        For y As Integer = 1601 To 1600 + lngMaxRireki
            Dim cmd As New OleDb.OleDbCommand With {.Connection = cn, .CommandText = "INSERT INTO UMA_RACE (Year, MonthDay, JyoCD, RaceNum, Wakuban, Umaban, KettoNum, DataKubun, Futan) VALUES (?, '0101', '05', '01', '1', '01', ?, '7', '550')"}
            cmd.Parameters.AddWithValue("", CStr(y))
            cmd.Parameters.AddWithValue("", U_KettoNum(2))
            cmd.ExecuteNonQuery()
        Next
        cn.Close()
        Assert.True(Module26.funRaceReadJRA("中山", #12/12/2026#, 1))
        Assert.Equal(#11/29/2026#, U_date(2, 1))
    End Sub

    <Fact>
    Public Sub ALoadThatCannotWriteSaysSoAndKeepsTheStamp()
        StartVan()
        Dim cn As ADODB.Connection = Open("JraVanDB.mdb")
        cn.Execute("DROP TABLE RACE")
        cn.Close()
        Dim seen As List(Of String) = TestApp.Answering(AddressOf Module25.modLoadDataLab, DialogResult.OK)
        Assert.StartsWith("DataLab.から読込めません。", seen.Single())
        Assert.Equal("00000000000000", New cIni(F_appPath() & "\Jra.ini").GetIniString("SpAnalyzer", "DataLab", "00000000000000"))
    End Sub

    <Fact>
    Public Sub ALaterRecordUpdatesTheRaceAndAnOlderOneDoesNot()
        StartVan()
        Dim card As String = File.ReadAllLines(Sample("JvData/RACE20261212.jvd"), Encoding.GetEncoding(932))(0) & vbCrLf
        Dim result As String = "RA7" & "20261214" & Mid(card, 12)   ' the same race's results, made later
        Dim import As New ZclsDBImport
        import.SetData(card, 110000)
        import.SetData(result, 110000)
        import.SetData(card, 110000)
        Assert.Equal(1, Count("JraVanDB.mdb", "SELECT * FROM RACE"))
        Assert.Equal(1, Count("JraVanDB.mdb", "SELECT * FROM RACE WHERE DataKubun = '7' AND MakeDate = '20261214'"))
    End Sub

    <Fact>
    Public Sub DatabaseInitialisationEmptiesTheImportAndResetsTheStamp()
        StartVan()
        TestApp.Answering(AddressOf Module25.modLoadDataLab, DialogResult.OK)
        Dim main As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        Assert.Equal({"全てのDataLab.読込データが初期化されます。初期化しますか？", "初期化完了"},
                     TestApp.Answering(Sub() TestApp.Handler(main, "データベースの初期化ToolStripMenuItem_Click", EventArgs.Empty),
                                       DialogResult.Yes, DialogResult.OK))
        For Each table As String In {"RACE", "UMA_RACE", "SCHEDULE"}
            Assert.Equal(0, Count("JraVanDB.mdb", "SELECT * FROM " & table))
        Next
        Assert.Equal(0, Count("kaisai.mdb", "SELECT * FROM kaisai"))

        ' the stamp is reset, so the next load reads every file again
        TestApp.Answering(AddressOf Module25.modLoadDataLab, DialogResult.OK)
        Assert.Equal(3, Count("JraVanDB.mdb", "SELECT * FROM RACE"))
    End Sub
End Class
