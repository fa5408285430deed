Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Net.Security

Module Module30
    Sub testu()
        ' The page text ends up in the shared strHtml, the same variable FunWebReadHtml fills.
        WebRequestResponse2.Main("https://keiba.yahoo.co.jp/race/denma/1809040811")
    End Sub
    Class WebRequestResponse2
        Public Shared Sub Main(ByVal url As String)
            '証明書検証ポリシーの設定
            System.Net.ServicePointManager.CertificatePolicy = New MyPolicy()

            '文字コードを指定する
            Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
            'WebRequestの作成
            Dim webreq As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
            webreq.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows XP)"

            'サーバーからの応答を受信するためのWebResponseを取得
            Dim webres As WebResponse = webreq.GetResponse()
            'ContentStreamを取得
            Dim stream As System.IO.Stream = webres.GetResponseStream()
            '文字コードを指定してStreamReaderを作成
            Dim sr As _
                New System.IO.StreamReader(stream, enc)
            '内容をすべて読み込む
            strHtml = sr.ReadToEnd()
            '閉じる
            sr.Close()
            ' Closing the reader already closes the stream it wraps, so this second close has no
            ' further effect.
            stream.Close()

        End Sub 'Main
    End Class
    'WebRequestの証明書を判定するクラス
    Class MyPolicy
        Implements ICertificatePolicy
        ''' <summary>
        ''' certificateProblem carries the error code found for the server certificate; any nonzero
        ''' value makes the request fail.
        ''' </summary>
        Function CheckValidationResult( _
            ByVal srvPoint As ServicePoint, _
            ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
            ByVal request As WebRequest, _
            ByVal certificateProblem As Integer) As Boolean _
            Implements ICertificatePolicy.CheckValidationResult
            '証明書に問題がなければOKとする
            Return certificateProblem = 0
        End Function
    End Class

End Module
