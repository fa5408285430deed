''' <summary>
''' Mode switch (Jra.ini Site) through the program's own menu handlers, and the JRA-VAN start-up's code table.
''' </summary>
Public Class IniTests
    <Fact>
    Public Sub SwitchToJraVanAndBack()
        ' A fresh app folder, with no Jra.ini in it, reads as the free-site mode.
        TestApp.Fresh()
        Module6.modVanHantei()
        Assert.False(booJraVan)

        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        Module6.modJraVanKirikae()
        ' Answering gives Yes to the confirmation and OK to the message that follows it.
        Answering(AddressOf f.JRAVANDataLab版への切替ToolStripMenuItem.PerformClick, DialogResult.Yes, DialogResult.OK)

        ' started again: mode, constants (code table), menus
        Module6.modVanHantei()
        Assert.True(booJraVan)
        ' subSetConst loads the code table: code 05 of table 2001 gives 東京, and an unknown code
        ' gives an empty string.
        Module6.subSetConst()
        Assert.Equal("東京", objCodeConv.GetCodeName("2001", "05", 3))
        Assert.Equal("", objCodeConv.GetCodeName("2001", "99", 3))
        f = WindowsApplication1.My.MyProject.Forms.frm00Main
        ' The menus and the title are set for JRA-VAN mode before switching back.
        Module6.modJraVanKirikae()
        Assert.Contains("JRA-VAN", f.Text)

        Answering(AddressOf f.無料サイト版への切替ToolStripMenuItem.PerformClick, DialogResult.Yes, DialogResult.OK)
        Module6.modVanHantei()
        Assert.False(booJraVan)
    End Sub

    <Fact>
    Public Sub SwitchAnsweredNoChangesNothing()
        TestApp.Fresh()
        Module6.modVanHantei()
        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        Module6.modJraVanKirikae()
        ' A No answer is the only dialog shown, and no Jra.ini gets written.
        Answering(AddressOf f.JRAVANDataLab版への切替ToolStripMenuItem.PerformClick, DialogResult.No)
        Module6.modVanHantei()
        Assert.False(booJraVan)
        Assert.False(File.Exists(Module5.F_appPath() & "\Jra.ini"))
    End Sub
End Class
