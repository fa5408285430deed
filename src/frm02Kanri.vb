''' <summary>
''' Management form that starts batch tasks. On load it lists the previous, current and next year in
''' cmbTarNen and shows the current one. Each of its seven buttons only calls one routine, passing
''' no argument except Button1's False, so the routines take their input from elsewhere, not from
''' these handlers.
''' </summary>
Public Class frm02Kanri

    Private Sub frm02Kanri_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Gold情報ファイル作成の対象年は setCmb と同じく前年～翌年
        Dim i As Integer
        For i = -1 To 1
            ' Format(Now, "yyyy") is turned into an Integer so the offset can be added: a current
            ' year Y gives the items Y-1, Y and Y+1.
            cmbTarNen.Items.Add(CInt(Format(Now, "yyyy")) + i)
        Next i
        ' Shows the current year, which is the middle item, though it is set as a string while the
        ' items are Integers.
        cmbTarNen.Text = Format(Now, "yyyy")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '予想巡回（TextBox1 の日）
        Call yosouZyunkai(False)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '期間巡回（TextBox3 ～ TextBox4 の開催日）
        Call kikanZyunkai()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'Gold情報ファイル作成（cmbTarNen の年）
        Call creatBabaFile()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'JRAグラフPDF作成（TextBox1 の日）
        Call modPdfJra()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        '無料公開レース
        Call FreeWeb()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        'SNS素材（全馬）
        Call modTwitterZenba()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        'SNS素材
        Call modTwitter()
    End Sub
End Class
