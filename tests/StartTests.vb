<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub MainFormIsCreated()
        Dim f As frm00Main = WindowsApplication1.My.MyProject.Forms.frm00Main
        Assert.NotNull(f)
        Module6.modJraVanKirikae()
        Assert.Contains("Gold", f.Text)
    End Sub
End Class
