''' <summary>
''' Its load handler is empty, so loading the form runs none of this class's code.
''' </summary>
Public Class frm06WebBrowser

    Private Sub frm06WebBrowser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
