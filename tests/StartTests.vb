<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The program's start (frm00Main_Load) on a new machine: app folder, mode, expiry check, menus.</summary>
Public Class StartTests
    <Fact>
    Public Sub FirstStartFillsTheAppFolderAndKeepsTheExpiryCheck()
        Dim home As String = Path.Combine(Path.GetTempPath(), "tipster-test-" & Guid.NewGuid.ToString("N"))
        ' The folder is only named here, not created, so the load itself must make the app folder
        ' beneath it.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        ' Clearing the default instance makes the next access build a new main form, so the load
        ' runs on fresh controls rather than a form left by earlier tests.
        WindowsApplication1.My.MyProject.Forms.frm00Main = Nothing
        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main

        Handler(f, "frm00Main_Load", EventArgs.Empty)

        For Each name As String In {"narbase.dat", "JraVanDB.mdb", "kaisai.mdb", "CodeTable.csv"}
            Assert.True(File.Exists(Path.Combine(home, "tipsterGOLD", name)), name)
        Next
        Assert.False(booJraVan)
        Assert.False(f.ToolStripButton1.Visible)
        Assert.False(booKigen)
        ' With booKigen false, the version label turns red, asks for the Gold file update and
        ' names the expiry date.
        Assert.Equal(Color.Red, f.lblVersion.ForeColor)
        Assert.Contains("Gold情報ファイルを更新してください", f.lblVersion.Text)
        Assert.Contains("2015/03/01", f.lblVersion.Text)
        Assert.True(WindowsApplication1.My.MyProject.Forms.frm03Kigen.Visible)
        Assert.Equal(New Object() {"1R"}, f.cmbTarRaceNo.Items.Cast(Of Object).ToArray())
        Assert.False(booKanri)
        Assert.Contains("インターネットに接続できません", f.ToolStripStatusLabel2.Text)
        ' Closes the expiry window that the load opened, so it stays out of later tests.
        WindowsApplication1.My.MyProject.Forms.frm03Kigen.Close()
    End Sub
End Class
