''' <summary>
''' Installing a Gold info file (menu 馬場情報ファイルの更新, the file picked in its dialog): a valid file with an old version date
''' replaces narbase.dat and is re-checked; a file that is not one leaves narbase.dat as it was.
''' </summary>
Public Class BabaFileTests
    <Fact>
    Public Sub ValidOldFileReplacesNarbase()
        Dim app As String = TestApp.Fresh()
        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        f.cmbTarRaceNo.Items.Clear()
        Module6.subSetConst()
        Module6.setCmb()

        ' the downloaded file: the shipped narbase (old version date) with a meeting of this year
        Dim nar As String = Path.Combine(Path.GetTempPath(), "GOLD情報ファイル" & Guid.NewGuid.ToString("N") & ".nar")
        File.Copy(Path.Combine(Module5.F_myPath(), "narbase.dat"), nar)
        AddRow(nar, "INSERT INTO T_kaisai (Year, MonthDay, JyoCD, Kaiji, Nichiji) VALUES (?, '0105', '06', '01', '01')", CStr(Now.Year))

        Dim seen = Answering(Sub() Handler(f, "馬場情報ファイルの更新ToolStripMenuItem_Click", EventArgs.Empty), nar, DialogResult.OK)

        Assert.Contains("2015/03/01", seen(0))
        Assert.Equal(File.ReadAllBytes(nar), File.ReadAllBytes(app & "/narbase.dat"))
        Dim d As New Date(Now.Year, 1, 5)
        Assert.True(f.ComboBox1.Items.Contains(d.ToString("yyyy\/MM\/dd") & "(" & "日月火水木金土"(d.DayOfWeek) & ")-中山"))
        Assert.False(booKigen)
        Assert.Contains("Gold情報ファイルを更新してください", f.lblVersion.Text)
        Assert.Equal(New Object() {"1R"}, f.cmbTarRaceNo.Items.Cast(Of Object).ToArray())
        WindowsApplication1.My.MyProject.Forms.frm03Kigen.Close()
    End Sub

    <Fact>
    Public Sub TextFileRenamedToNarIsRefused()
        Dim app As String = TestApp.Fresh()
        Dim before() As Byte = File.ReadAllBytes(app & "/narbase.dat")
        Dim txt As String = Path.Combine(Path.GetTempPath(), "GOLD情報ファイル" & Guid.NewGuid.ToString("N") & ".nar")
        File.WriteAllText(txt, "GOLD情報ファイルではないテキスト" & vbCrLf)

        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        Dim seen = Answering(Sub() Handler(f, "馬場情報ファイルの更新ToolStripMenuItem_Click", EventArgs.Empty), txt, DialogResult.OK)

        Assert.Contains("GOLD情報ファイルではありません", seen(0))
        Assert.Equal(before, File.ReadAllBytes(app & "/narbase.dat"))
    End Sub
End Class
