
''' <summary>
''' Free-site mode: a race read from the sample site (tests/site, served by busybox httpd on a loopback
''' port) through the program's own reader, a meeting the site has no page for, and the race-list window.
''' </summary>
Public Class FreeSiteTests
    Implements IDisposable

    Private Shared ReadOnly Port As Integer = FreePort()
    Private ReadOnly server As Process

    Public Sub New()
        Dim site As String = Sample("site")
        Dim app As String = TestApp.Fresh()
        Module6.modVanHantei()
        Module6.subSetConst()
        Process.Start(New ProcessStartInfo("sqlite3", """" & app.Replace("\", "/") & "/narbase.dat"" "".read " & site & "/narbase.sql""") With {.UseShellExecute = False}).WaitForExit()
        Dim ini As New cIni(app & "\Jra.ini")
        ini.SetIniString("SpAnalyzer", "SyutubaUrl", "http://127.0.0.1:" & Port & "/race/denma/")
        ini.SetIniString("SpAnalyzer", "UmaUrl", "http://127.0.0.1:" & Port & "/horse/")
        server = Process.Start(New ProcessStartInfo("busybox", "httpd -f -p 127.0.0.1:" & Port & " -h " & site) With {.UseShellExecute = False})
        For i As Integer = 1 To 50
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ' A loopback port that nothing listens on, so that two test runs on one machine do not meet.
    Private Shared Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
    End Sub

    <Fact>
    Public Sub RaceIsReadFromTheSiteWithIndexes()
        Assert.True(funRaceRead("中山", #12/13/2026#, 1))

        Assert.Equal(8, R_tousuu)
        Assert.Equal("モックキング", U_name(3))
        Assert.Equal(1600, R_kyori)
        ' Runner 1's last run (東京 芝1600, 2026/11/22, 1:35.4, 56kg) against T_avetime 95.6 and
        ' T_sisuu 0.2: ((95.6 - 95.4) / 1600 * 1500 + 0.2) * 10 + 50 + 20 + 1 * 1600 / 1500.
        Assert.Equal(74.94, U_sisuu(1, 1), 2)
        For i As Integer = 1 To R_tousuu
            Assert.NotEqual(0.0!, anaSisuu(i))
        Next
    End Sub

    <Fact>
    Public Sub MeetingWithoutPageIsRefused()
        Dim ok As Boolean = True
        Dim texts = TestApp.Answering(Sub() ok = funRaceRead("中山", #12/12/2026#, 1), DialogResult.OK, DialogResult.OK)

        Assert.False(ok)
        Assert.Equal("出馬表を読込めません。対象レースが存在しないか、ネットに未接続です。", texts(1))
    End Sub

    <Fact>
    Public Sub ExpiredGoldFileRefusesRace2()
        Dim ok As Boolean = True
        Dim texts = TestApp.Answering(Sub() ok = funRaceRead("中山", #12/13/2026#, 2), DialogResult.OK)

        Assert.False(ok)
        Assert.Equal({"Gold情報ファイルを更新してください。"}, texts)
    End Sub

    <Fact>
    Public Sub RaceListStepsBetweenDaysAndReadsTheClickedRace()
        Dim f As frm05Kaisai = WindowsApplication1.My.MyProject.Forms.frm05Kaisai
        f.Label1.Text = "2026/12/13(日)"
        kaisaiWritePre()
        Assert.Equal("2026/12/12(土)", f.Label1.Text)
        ' no day before the first or after the last: the shown day stays
        kaisaiWritePre()
        Assert.Equal("2026/12/12(土)", f.Label1.Text)
        kaisaiWriteNext()
        Assert.Equal("2026/12/13(日)", f.Label1.Text)
        kaisaiWriteNext()
        Assert.Equal("2026/12/13(日)", f.Label1.Text)
        Assert.Equal("中山", f.gridKaisai.Item(0, 0).Value)

        Dim grid As DataGridView = f.gridKaisai
        Dim click = Sub(column As Integer)
                        grid.CurrentCell = grid.Item(column, 0)
                        Assert.Empty(Answering(Sub() GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(column, 0)})))
                    End Sub
        ' the venue's name is no race: nothing is read and the window stays
        R_tousuu = 0
        click(0)
        Assert.Equal(0, R_tousuu)
        Assert.True(f.Visible)
        click(1)

        Assert.Equal(8, R_tousuu)
        Assert.Equal("2026/12/13 Ｊ中山", Format(R_date, "yyyy/MM/dd") & " " & R_zyo)

        ' no meeting on or before today: no day is shown
        TestApp.AddRow(F_appPath() & "\narbase.dat", "DELETE FROM T_kaisai")
        kaisaiWriteFirst()
        Assert.False(WindowsApplication1.My.MyProject.Forms.frm05Kaisai.Visible)
    End Sub

    <Fact>
    Public Sub AnEmptyPageIsNoPage()
        Dim empty As String = Path.GetTempFileName()
        Assert.False(FunWebReadHtml(New Uri(empty).AbsoluteUri, 0, "euc-jp"))
    End Sub
End Class
