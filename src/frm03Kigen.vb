''' <summary>
''' Its only button hands a web address to xdg-open, then closes this window.
''' </summary>
Public Class frm03Kigen

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call System.Diagnostics.Process.Start("xdg-open", "http://www.racing-info.example/")
        Me.Close()

    End Sub
End Class
