' Stand-in for the Jet database engine (Microsoft.Jet.OLEDB.4.0), shared by ADODB.vb and OleDb.vb:
' the .mdb/.dat files are SQLite files here, opened through Mono.Data.Sqlite. Jet SQL as the program
' writes it is handed on with [name] identifiers, #date# literals and ? parameters translated.
Imports System.Globalization
Imports System.Text
Imports Mono.Data.Sqlite

Friend Module JetSql
    ' Dates are stored as this text, so that they compare in date order.
    Private Const DateText As String = "yyyy-MM-dd HH:mm:ss"

    ''' <summary>Opens the file named by the Jet connection string's Data Source (passwords are ignored).</summary>
    Public Function Connect(ByVal connectionString As String) As SqliteConnection
        Dim path As String = ""
        For Each part As String In connectionString.Split(";"c)
            Dim kv() As String = part.Split(New Char() {"="c}, 2)
            ' Only the Data Source key is read, so Provider and every other key are ignored and
            ' any connection string opens the named file as SQLite, whereas OLE DB would load the
            ' provider that Provider names.
            If kv.Length = 2 AndAlso String.Equals(kv(0).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                path = kv(1).Trim().Replace("\", "/")
            End If
        Next
        If Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("Could not find file '" & path & "'.", path)
        Dim con As New SqliteConnection("Data Source=" & path & ";Version=3;FailIfMissing=True")
        con.Open()
        Return con
    End Function

    ''' <summary>Jet SQL -> SQLite: [name] -> "name", #date# -> 'yyyy-MM-dd HH:mm:ss', ? -> @p1, @p2, ...</summary>
    Public Function Translate(ByVal sql As String) As String
        Dim sb As New StringBuilder()
        Dim n As Integer = 0
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            Select Case c
                Case "'"c
                    Dim j As Integer = i + 1
                    While j < sql.Length
                        If sql(j) = "'"c Then
                            If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then j += 1 Else Exit While
                        End If
                        j += 1
                    End While
                    j = Math.Min(j, sql.Length - 1)
                    sb.Append(sql, i, j - i + 1)
                    i = j
                Case "["c
                    Dim j As Integer = sql.IndexOf("]"c, i)
                    sb.Append(""""c).Append(sql, i + 1, j - i - 1).Append(""""c)
                    i = j
                Case "#"c
                    Dim j As Integer = sql.IndexOf("#"c, i + 1)
                    Dim d As Date = Date.Parse(sql.Substring(i + 1, j - i - 1), CultureInfo.InvariantCulture)
                    sb.Append("'").Append(d.ToString(DateText, CultureInfo.InvariantCulture)).Append("'")
                    i = j
                Case "?"c
                    n += 1
                    sb.Append("@p").Append(n)
                Case Else
                    sb.Append(c)
            End Select
            i += 1
        End While
        Return sb.ToString()
    End Function

    Private Function Prepare(ByVal con As SqliteConnection, ByVal sql As String, ByVal args As IList) As SqliteCommand
        If con Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        Dim cmd As SqliteCommand = con.CreateCommand()
        cmd.CommandText = Translate(sql)
        If args IsNot Nothing Then
            For i As Integer = 0 To args.Count - 1
                cmd.Parameters.AddWithValue("@p" & (i + 1), ToDb(args(i)))
            Next
        End If
        Return cmd
    End Function

    Public Function ToDb(ByVal v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is Date Then Return CDate(v).ToString(DateText, CultureInfo.InvariantCulture)
        Return v
    End Function

    Public Function Execute(ByVal con As SqliteConnection, ByVal sql As String, Optional ByVal args As IList = Nothing) As Integer
        Using cmd As SqliteCommand = Prepare(con, sql, args)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Reads the result into a table whose column types follow the declared column types (DATETIME -> Date, ...).</summary>
    Public Function Load(ByVal con As SqliteConnection, ByVal sql As String, Optional ByVal args As IList = Nothing) As DataTable
        Dim t As New DataTable()
        Using cmd As SqliteCommand = Prepare(con, sql, args)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                For i As Integer = 0 To r.FieldCount - 1
                    t.Columns.Add(r.GetName(i), ColumnType(r.GetDataTypeName(i)))
                Next
                While r.Read()
                    Dim v(r.FieldCount - 1) As Object
                    For i As Integer = 0 To r.FieldCount - 1
                        v(i) = FromDb(r.GetValue(i), t.Columns(i).DataType)
                    Next
                    t.Rows.Add(v)
                End While
            End Using
        End Using
        Return t
    End Function

    Private Function ColumnType(ByVal decl As String) As Type
        decl = If(decl, "").ToUpperInvariant()
        If decl.Contains("CHAR") OrElse decl.Contains("TEXT") OrElse decl.Contains("MEMO") Then Return GetType(String)
        If decl.Contains("DATE") OrElse decl.Contains("TIME") Then Return GetType(Date)
        If decl.Contains("INT") OrElse decl.Contains("LONG") Then Return GetType(Integer)
        If decl.Contains("SINGLE") Then Return GetType(Single)
        If decl.Contains("REAL") OrElse decl.Contains("DOUB") OrElse decl.Contains("FLOA") Then Return GetType(Double)
        If decl.Contains("BIT") OrElse decl.Contains("BOOL") Then Return GetType(Boolean)
        Return GetType(Object)
    End Function

    Private Function FromDb(ByVal v As Object, ByVal t As Type) As Object
        If v Is DBNull.Value OrElse t Is GetType(Object) OrElse t.IsInstanceOfType(v) Then Return v
        If t Is GetType(Date) Then Return Date.Parse(CStr(v), CultureInfo.InvariantCulture)
        Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
    End Function
End Module
