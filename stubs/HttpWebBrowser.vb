' Stand-in for the browser engine behind System.Windows.Forms.WebBrowser (frm06WebBrowser.WebBrowser1).
' Mono's WebBrowser has no engine here and never leaves Uninitialized, so Module31's ReadWebBrowser
' would wait for ever. This control fetches the page over HTTP (System.Net) and decodes it with the
' charset the response or the page's <meta> declares (else the platform default, as the browser does).
' A server's error page becomes the document as in a browser; no answer at all gives an empty one.
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class HttpWebBrowser
    Inherits Control

    Private mReadyState As WebBrowserReadyState = WebBrowserReadyState.Uninitialized
    Private mDocumentText As String = ""

    Public Property ScriptErrorsSuppressed As Boolean

    Public ReadOnly Property ReadyState As WebBrowserReadyState
        Get
            Return mReadyState
        End Get
    End Property

    Public ReadOnly Property DocumentText As String
        Get
            Return mDocumentText
        End Get
    End Property

    Public Sub Navigate(ByVal urlString As String)
        Dim data As Byte() = New Byte() {}
        Dim contentType As String = ""

        mReadyState = WebBrowserReadyState.Loading
        Try
            Using res As WebResponse = WebRequest.Create(urlString).GetResponse()
                data = ReadAll(res, contentType)
            End Using
        Catch ex As WebException
            If ex.Response IsNot Nothing Then data = ReadAll(ex.Response, contentType)
        End Try

        mDocumentText = GetPageEncoding(contentType, data).GetString(data)
        mReadyState = WebBrowserReadyState.Complete
    End Sub

    Private Shared Function ReadAll(ByVal res As WebResponse, ByRef contentType As String) As Byte()
        contentType = res.ContentType
        Using st As System.IO.Stream = res.GetResponseStream(), ms As New System.IO.MemoryStream
            st.CopyTo(ms)
            Return ms.ToArray()
        End Using
    End Function

    ' The HTTP header's charset first, then the page's <meta charset=...> / <meta ... content="...; charset=...">.
    Private Shared Function GetPageEncoding(ByVal contentType As String, ByVal data As Byte()) As Encoding
        Dim m As Match = Regex.Match(If(contentType, ""), "charset=[""']?([\w\-]+)", RegexOptions.IgnoreCase)
        If Not m.Success Then m = Regex.Match(Encoding.ASCII.GetString(data), "<meta[^>]+charset=[""']?([\w\-]+)", RegexOptions.IgnoreCase)
        If m.Success Then
            Try
                Return Encoding.GetEncoding(m.Groups(1).Value)
            Catch ex As ArgumentException
            End Try
        End If
        Return Encoding.Default
    End Function
End Class
