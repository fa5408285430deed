Imports System.Drawing

''' <summary>
''' The race display after a read: the program's own post-read routines (funCalSpSisuu, drawPrintBacyu,
''' writeGraphGrid, drawGraph, iniBunseki, drawTaisen, in funRaceRead's order) on a small race put into the globals the
''' way the readers fill them, and the main form's handlers on the grids.
''' </summary>
Public Class GridTests
    Implements IDisposable

    ' 3 runners, 東京 芝1600 on 2024/05/26. Runners 1 and 2 met in 東京11R of 2024/04/28; runner 2 did
    ' not finish (time 0, index 0) a 芝1600 at 中山; runner 3 ran once, on dirt, 98 days before. alter
    ' changes the race on its fresh app folder before the indexes are computed.
    Friend Shared Function ShowRace(Optional ByVal alter As Action = Nothing) As frm00Main
        setRedim(18, lngMaxRireki)
        R_tousuu = 3
        R_date = #5/26/2024#
        R_zyo = "Ｊ東京"
        R_kyori = 1600
        R_siba = 1
        Dim names() As String = {"", "アルファ", "ベータ", "ガンマ"}
        For i As Integer = 1 To 3
            U_waku(i, 0) = i
            U_name(i) = names(i)
        Next
        Run(1, 1, #4/28/2024#, "Ｊ東京", 0, 1, 94.0F, 80)
        Run(1, 2, #10/1/2023#, "Ｊ中山", 0, 3, 121.0F, 70)
        U_kyori(1, 2) = 2000
        Run(2, 1, #4/28/2024#, "Ｊ東京", 0, 2, 94.2F, 78)
        Run(2, 2, #3/10/2024#, "Ｊ中山", 0, 0, 0, 0)
        Run(3, 1, #2/18/2024#, "Ｊ東京", 1, 5, 96.5F, 60)

        ' Errors raise instead of showing a message box.
        booKanri = True
        TestApp.Fresh()
        If alter IsNot Nothing Then alter()
        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        funCalSpSisuu()
        drawPrintBacyu()
        writeGraphGrid()
        GraphShift = 0
        drawGraph(1)
        iniBunseki()
        drawTaisen()
        Return f
    End Function

    ' One past run: 11R, 芝1600 unless dirt, good going, 16 runners.
    Friend Shared Sub Run(u As Integer, k As Integer, d As Date, zyo As String, dirt As Integer, cyaku As Integer,
                           time As Single, sisuu As Single)
        U_date(u, k) = d : U_zyo(u, k) = zyo : U_rno(u, k) = 11 : U_siba(u, k) = 1 - dirt : U_kyori(u, k) = 1600
        U_baba(u, k) = 1 : U_cyaku(u, k) = cyaku : U_tousuu(u, k) = 16 : U_time(u, k) = time
        U_sisuu(u, k) = sisuu : U_sisuu3f(u, k) = sisuu / 2 : U_waku(u, k) = u
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        booKanri = False
    End Sub

    <Fact>
    Public Sub EveryRunnerIsListed()
        Dim f As frm00Main = ShowRace()
        ' 馬柱: row k-1; graph list and 指数検証: row k; 対戦表: row k-1 and a column for the race runners 1 and 2 ran.
        Assert.Equal("ガンマ" & vbCrLf, f.gridPrintBacyu(3, 2).Value)
        Assert.Equal("ガンマ", f.gridKensyou(2, 3).Value)
        Assert.Equal("ガンマ", f.DataGridView1(3, 3).Value)
        Assert.Equal("ガンマ", f.gridTaisen(3, 2).Value)
        Assert.Equal("1着 80", f.gridTaisen(7, 0).Value)
        Assert.Equal("2着 78", f.gridTaisen(7, 1).Value)
        ' Mono draws no line that does not fit: the 馬柱 rows are taller than their text alone, and the
        ' 指数検証 columns are as wide as their text.
        Assert.True(f.gridPrintBacyu.Rows(2).Height > f.gridPrintBacyu.Rows(2).GetPreferredHeight(2, DataGridViewAutoSizeRowMode.AllCells, True))
        Assert.True(f.gridKensyou.Columns(2).Width >= TextRenderer.MeasureText("ガンマ", f.gridKensyou.DefaultCellStyle.Font).Width)
    End Sub

    <Fact>
    Public Sub RowClickDrawsThatRunner()
        Dim f As frm00Main = ShowRace()
        f.DataGridView1.CurrentCell = f.DataGridView1(3, 3)
        TestApp.Handler(f, "DataGridView1_CellClick", New DataGridViewCellEventArgs(3, 3))
        Assert.Equal(3, nowUno)
        Assert.Equal(Color.LightBlue, f.DataGridView1(3, 3).Style.BackColor)
        Assert.Equal(Color.White, f.DataGridView1(3, 1).Style.BackColor)

        ' the heading row names no runner: the previous button then goes on from runner 3
        f.DataGridView1.CurrentCell = f.DataGridView1(3, 0)
        TestApp.Handler(f, "DataGridView1_CellClick", New DataGridViewCellEventArgs(3, 0))
        TestApp.Handler(f, "ToolStripButton4_Click", EventArgs.Empty)
        Assert.Equal(2, nowUno)
    End Sub

    ' A track variant for the runs of a day at 東京, which makes them count in the 指数検証 indexes.
    Friend Shared Sub TrackVariant(ByVal d As Date, ByVal siba As Integer)
        TestApp.AddRow(F_appPath() & "\narbase.dat", "INSERT INTO T_sisuu (S_date, S_zyo, S_siba, S_sisuu) VALUES (?, '05', ?, 0.1)", d, siba)
    End Sub

    <Fact>
    Public Sub ASecondRaceKeepsNoGateFactorOrRateOfTheFirst()
        Dim f As frm00Main = ShowRace(Sub() TestApp.AddRow(F_appPath() & "\narbase.dat", "INSERT INTO T_waku (W_zyo, W_kyori, W_sibaD, W_waku, W_kakeritu) VALUES ('Ｊ東京', 1600, 1, 0, 1.05)"))
        Assert.Equal("105%", f.gridKensyou(5, 1).Value)
        Assert.Equal("100%", f.gridTaisen(6, 0).Value)

        ' the next race has no gate factor, and runner 2 ran its 東京11R a week before runner 1
        ShowRace(Sub() U_date(2, 1) = #4/21/2024#)
        Assert.Equal(Format(0!, "###%"), f.gridKensyou(5, 1).Value)
        Assert.Equal("", f.gridTaisen(6, 0).Value)
    End Sub

    <Fact>
    Public Sub BestOfTheLastFiveRunsIsTheirMaximum()
        ' Two runs at the race's distance more than 120 days before (runner 3), two at 2000m (runner 2):
        ' the higher earlier one is the best, scaled by 0.95 and by 0.9 for the wider band.
        Dim f As frm00Main = ShowRace(Sub()
                                          Run(3, 2, #12/1/2023#, "Ｊ東京", 0, 1, 95.0F, 80)
                                          Run(3, 3, #11/1/2023#, "Ｊ東京", 0, 1, 95.0F, 79)
                                          Run(2, 3, #12/2/2023#, "Ｊ東京", 0, 1, 121.0F, 80)
                                          Run(2, 4, #11/2/2023#, "Ｊ東京", 0, 1, 121.0F, 79)
                                          U_kyori(2, 3) = 2000 : U_kyori(2, 4) = 2000
                                          For Each d As Date In {#12/1/2023#, #11/1/2023#, #12/2/2023#, #11/2/2023#}
                                              TrackVariant(d, 1)
                                          Next
                                      End Sub)
        ' index02 = 0.7 × index + 0.3 × 3F index = 68 for 80
        Assert.Equal(Format(68 * 0.95, "###"), f.gridKensyou(9, 3).Value)
        Assert.Equal(Format(68 * 0.9, "###"), f.gridKensyou(9, 2).Value)
    End Sub

    <Fact>
    Public Sub LateSectionIndexTakesOnlyItsOwnRacesDeduction()
        ' Runner 1 ran a local race with a time, then a JRA race with a 3F time but no finishing time;
        ' runner 2 ran only that JRA race. Both JRA races get the same 3F index.
        setRedim(18, lngMaxRireki)
        R_tousuu = 2
        Run(1, 1, #4/28/2024#, "大井", 0, 1, 94.0F, 0)
        Run(1, 2, #4/21/2024#, "Ｊ東京", 0, 1, 0, 0)
        Run(2, 1, #4/21/2024#, "Ｊ東京", 0, 1, 0, 0)
        For u As Integer = 1 To 2
            For k As Integer = 1 To 2
                U_AveTime(u, k) = 95.0F : U_3f(u, k) = 34.0F : U_hutan(u, k) = 55
            Next
        Next
        GetType(frm00Main).Assembly.GetType("WindowsApplication1.Module10").GetMethod("calSpSisuu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
        Assert.Equal(U_sisuu3f(2, 1), U_sisuu3f(1, 2))
    End Sub

    <Fact>
    Public Sub AnalysisFollowsFilters()
        Dim f As frm00Main = ShowRace()
        ' Default (all runs): the average skips empty and unfinished runs; the 1600m column is the 5th of nine.
        Assert.Equal(60.0, CDbl(f.gridBunseki(7, 2).Value))
        Assert.Equal("1600m", f.gridBunsekiT.Columns(8).HeaderText)
        Assert.Equal(F_time(94.2F), f.gridBunsekiT(8, 1).Value)
        Assert.Equal(F_time(96.5F), f.gridBunsekiT(8, 2).Value)

        f.cmbSiba.SelectedItem = "D"
        TestApp.Handler(f, "Button3_Click", EventArgs.Empty)
        Assert.Equal(0.0, CDbl(f.gridBunseki(7, 0).Value))
        Assert.Equal(60.0, CDbl(f.gridBunseki(7, 2).Value))

        f.cmbKikanT.SelectedItem = "3ヶ月以内"
        TestApp.Handler(f, "Button2_Click_1", EventArgs.Empty)
        Assert.Equal(F_time(94.0F), f.gridBunsekiT(8, 0).Value)
        Assert.Equal("", f.gridBunsekiT(8, 2).Value)
    End Sub
End Class
