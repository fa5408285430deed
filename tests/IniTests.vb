''' <summary>
''' Mode switch (Jra.ini Site) through the program's own menu handlers, and the JRA-VAN start-up's code table.
''' </summary>
Public Class IniTests
    ' Clicks the menu item while the message boxes that open are answered, in order.
    Friend Shared Sub ClickAnswering(ByVal item As ToolStripItem, ByVal ParamArray answers() As DialogResult)
        DialogAnswer.Run(AddressOf item.PerformClick, answers)
    End Sub

    <Fact>
    Public Sub SwitchToJraVanAndBack()
        TestApp.Fresh()
        Module6.modVanHantei()
        Assert.False(booJraVan)

        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        Module6.modJraVanKirikae()
        ClickAnswering(f.JRAVANDataLab版への切替ToolStripMenuItem, DialogResult.Yes, DialogResult.OK)

        ' started again: mode, constants (code table), menus
        Module6.modVanHantei()
        Assert.True(booJraVan)
        Module6.subSetConst()
        Assert.Equal("東京", objCodeConv.GetCodeName("2001", "05", 3))
        Assert.Equal("", objCodeConv.GetCodeName("2001", "99", 3))
        f = WindowsApplication1.My.MyProject.Forms.frm00Main
        Module6.modJraVanKirikae()
        Assert.Contains("JRA-VAN", f.Text)

        ClickAnswering(f.無料サイト版への切替ToolStripMenuItem, DialogResult.Yes, DialogResult.OK)
        Module6.modVanHantei()
        Assert.False(booJraVan)
    End Sub

    <Fact>
    Public Sub SwitchAnsweredNoChangesNothing()
        TestApp.Fresh()
        Module6.modVanHantei()
        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        Module6.modJraVanKirikae()
        ClickAnswering(f.JRAVANDataLab版への切替ToolStripMenuItem, DialogResult.No)
        Module6.modVanHantei()
        Assert.False(booJraVan)
        Assert.False(File.Exists(Module5.F_appPath() & "\Jra.ini"))
    End Sub
End Class

''' <summary>Runs a step of the program while a timer answers each modal dialog (message box) that opens, in order.</summary>
Friend Module DialogAnswer
    Public Sub Run(ByVal action As Action, ByVal ParamArray answers() As DialogResult)
        Dim queue As New Queue(Of DialogResult)(answers)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal AndAlso queue.Count > 0 Then
                                       f.DialogResult = queue.Dequeue()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Assert.Equal(0, queue.Count)
    End Sub
End Module
