''' <summary>
''' Offers three actions: load data and close, call JVSetUIProperties on the JVLink control, and
''' reset the read stamp in Jra.ini. The load handler sets the shared SS and SE before any button
''' click can run modLoadDataLab.
''' </summary>
Public Class frm04DataLab
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call modLoadDataLab()
        Me.Close()
    End Sub

    Private Sub frm04DataLab_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Set on every load, so the brackets are in place whenever this form's buttons run.
        SS = "["
        SE = "]"

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim RetCode As Long

        RetCode = AxJVLink1.JVSetUIProperties()
        ' Only a nonzero return code is shown, along with the code itself.
        If RetCode <> 0 Then
            MsgBox("JVSetUIPropertiesエラー コード：" & RetCode & "：", MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim iniStr As String = F_appPath() & "\Jra.ini"

        Dim ini As cIni = New cIni(iniStr)

        ' Fourteen zeros overwrite the SpAnalyzer/DataLab key in Jra.ini under the application
        ' path.
        ini.SetIniString("SpAnalyzer", "DataLab", "00000000000000")

        MsgBox("読込スタンプを初期化しました。")

    End Sub
End Class
