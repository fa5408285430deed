' Loads a URL in the browser form, pumps DoEvents until loading completes, saves the page HTML to
' strHtml, then calls subHtmlChange.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Module Module31
	
    Public Sub ReadWebBrowser(ByVal tarUrl As String)

        'ページナビゲーション  
        frm06WebBrowser.WebBrowser1.Navigate(tarUrl)

        'ロードが完了するまで待機する  
        While frm06WebBrowser.WebBrowser1.ReadyState <> Windows.Forms.WebBrowserReadyState.Complete
            Application.DoEvents()
        End While

        'フォームにWebBrowserを追加してDocumentTextを取得するとHTMLが取れる  
        strHtml = frm06WebBrowser.WebBrowser1.DocumentText

        ' This runs only after strHtml holds the loaded page.
        Call subHtmlChange()

    End Sub
End Module
