' Stand-in for System.Data.OleDb with Provider=Microsoft.Jet.OLEDB.4.0 (Mono's OleDb throws
' NotImplementedException): the members the program calls, handing on to SQLite through JetSql.vb.
' The program names it as OleDb.* (global namespace), found before System.Data.OleDb.
Imports Mono.Data.Sqlite

Namespace OleDb
    Public Class OleDbConnection
        Implements IDisposable
        Public ConnectionString As String
        Friend Db As SqliteConnection

        Public Sub New()
        End Sub
        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            If Db IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Db = JetSql.Connect(ConnectionString)
        End Sub

        Public Sub Close()
            If Db Is Nothing Then Exit Sub
            Db.Close()
            Db = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Connection As OleDbConnection
        Public CommandText As String
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Function ExecuteScalar() As Object
            Dim t As DataTable = JetSql.Load(Connection.Db, CommandText, Parameters.Values)
            If t.Rows.Count = 0 Then Return Nothing
            Return t.Rows(0)(0)
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return JetSql.Execute(Connection.Db, CommandText, Parameters.Values)
        End Function
    End Class

    ''' <summary>Bound to the ? marks by position (the names are not used), as OLE DB does.</summary>
    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub
        Public Sub Clear()
            Values.Clear()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly mSql As String
        Private ReadOnly mCon As OleDbConnection

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            mSql = selectCommandText
            mCon = selectConnection
        End Sub

        ''' <summary>Opens the connection if it is closed and closes it again, as DbDataAdapter.Fill does.</summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim opened As Boolean = mCon.Db Is Nothing
            If opened Then mCon.Open()
            Try
                Dim t As DataTable = JetSql.Load(mCon.Db, mSql)
                t.TableName = srcTable
                If dataSet.Tables.Contains(srcTable) Then
                    dataSet.Tables(srcTable).Merge(t)
                Else
                    dataSet.Tables.Add(t)
                End If
                Return t.Rows.Count
            Finally
                If opened Then mCon.Close()
            End Try
        End Function
    End Class
End Namespace
