''' <summary>
''' JV-Dataのコード表（CodeTable.csv）によるコード→名称変換。
''' CSVは1行1コードで「コード表番号,コード,名称1,名称2,…」（Shift_JIS）。
''' 名称の並びはJV-Data仕様書のコード表の列の順（例 2001: 競馬場名,略称1文字,略称2文字,略称3文字,欧字名）。
''' </summary>
Public Class ZclsCodeConv
    ''' <summary>
    ''' Holds the path last assigned and is returned as is; the table is filled only by the setter,
    ''' so GetCodeName before any assignment gives "" for every code.
    ''' </summary>
    Private mFileName As String
    Private mTable As New Dictionary(Of String, String())

    'コード表ファイル名（設定すると読み込む）
    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
            mTable.Clear()
            ' The table is cleared before reading, so a file that cannot be read leaves it empty;
            ' lines with fewer than three fields are skipped, and a later line with the same table
            ' number and code replaces an earlier one.
            For Each strLine As String In System.IO.File.ReadAllLines(value, System.Text.Encoding.GetEncoding("shift_jis"))
                Dim arr() As String = strLine.Split(","c)
                If arr.Length > 2 Then mTable(arr(0).Trim() & "," & arr(1).Trim()) = arr
            Next
        End Set
    End Property

    'コード表番号・コードの、列番号（1～）の名称。無いコードは ""
    Public Function GetCodeName(ByVal strTable As String, ByVal strCode As String, ByVal intColumn As Integer) As String
        Dim arr() As String = Nothing
        If Not mTable.TryGetValue(strTable & "," & strCode, arr) Then Return ""
        ' Column n is arr(n + 1): for a line "T,C,A,B", column 1 gives A, column 2 gives B, and
        ' column 3 or 0 gives "". The stored key was trimmed but the query key is not.
        If intColumn < 1 OrElse intColumn + 1 >= arr.Length Then Return ""
        Return arr(intColumn + 1)
    End Function
End Class
