' Stand-in for ADODB (Microsoft ActiveX Data Objects, COM) over the Jet engine: the members the program
' calls, handing on to SQLite through JetSql.vb. Keeps the Jet/ADO behaviour the program relies on:
' exact RecordCount, EOF, BOF, Move*, AddNew/Update (a duplicate key raises), CancelUpdate, edits of the
' current row saved by Update or by moving off the row, transactions, Execute and ? parameters.
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Namespace ADODB
    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum
    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
    End Enum
    Public Enum DataTypeEnum
        adVarWChar = 202
    End Enum
    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection
        Public ConnectionString As String
        Public CommandTimeout As Integer = 30
        Friend Db As SqliteConnection

        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If Db IsNot Nothing Then Throw New COMException("Operation is not allowed when the object is open.")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Db = JetSql.Connect(Me.ConnectionString)
        End Sub

        Public Sub Close()
            If Db Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.")
            Db.Close()
            Db = Nothing
        End Sub

        ''' <summary>
        ''' Ignores Options and always returns Nothing; ADO's Connection.Execute returns a
        ''' Recordset, which is closed when the command yields no rows. RecordsAffected is filled
        ''' here as in ADO.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            RecordsAffected = JetSql.Execute(Db, CommandText)
            Return Nothing
        End Function

        ' Jet transactions nest; savepoints do too.
        Public Sub BeginTrans()
            ' A Sub here, whereas ADO's BeginTrans is a function that returns the new nesting
            ' level.
            JetSql.Execute(Db, "SAVEPOINT jet")
        End Sub
        Public Sub CommitTrans()
            JetSql.Execute(Db, "RELEASE jet")
        End Sub
        Public Sub RollbackTrans()
            JetSql.Execute(Db, "ROLLBACK TO jet")
            JetSql.Execute(Db, "RELEASE jet")
        End Sub
    End Class

    Public Class Recordset
        Private mCon As Connection
        Private mTable As DataTable          ' rows read at Open, columns of the SELECT
        Private mRowIds As New List(Of Object)
        Private mTableName As String         ' set for "SELECT * FROM table ...": the rows can be changed
        Private mPos As Integer
        Private mEdits As Dictionary(Of Integer, Object)   ' pending values of the current/new row
        Private mAdding As Boolean
        Private mPrevPos As Integer

        ''' <summary>
        ''' CursorType, LockType and Options are ignored: every recordset here can move both ways
        ''' and reports an exact RecordCount. ADO instead gives -1 for RecordCount and rejects
        ''' MovePrevious on an adOpenForwardOnly cursor, which is the kind the import classes open.
        ''' </summary>
        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly, Optional ByVal Options As Integer = -1)
            If mTable IsNot Nothing Then Throw New COMException("Operation is not allowed when the object is open.")
            Dim sql As String
            Dim args As IList = Nothing
            If TypeOf Source Is Command Then
                Dim cmd As Command = DirectCast(Source, Command)
                sql = cmd.CommandText
                args = cmd.Parameters.Values
                mCon = cmd.ActiveConnection
            Else
                sql = Source
                mCon = ActiveConnection
            End If
            If mCon Is Nothing OrElse mCon.Db Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.")
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sql, "^\s*SELECT\s+\*\s+FROM\s+(\[[^\]]+\]|\w+)(.*)$", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
            mTableName = Nothing
            If m.Success Then
                mTableName = m.Groups(1).Value.Trim("["c, "]"c)
                sql = "SELECT [" & mTableName & "].rowid AS [__rowid__], [" & mTableName & "].* FROM " & m.Groups(1).Value & m.Groups(2).Value
            End If
            Dim t As DataTable = JetSql.Load(mCon.Db, sql, args)
            mRowIds.Clear()
            If mTableName IsNot Nothing Then
                For Each r As DataRow In t.Rows
                    mRowIds.Add(r(0))
                Next
                t.Columns.RemoveAt(0)
            End If
            mTable = t
            mPos = 0
            mEdits = Nothing
            mAdding = False
        End Sub

        Public Sub Close()
            If mTable Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.")
            mTable = Nothing
            mEdits = Nothing
            mAdding = False
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return mPos >= Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return mPos < 0 OrElse Table.Rows.Count = 0
            End Get
        End Property

        Public Sub MoveNext()
            SaveEdits()
            If EOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
            mPos += 1
        End Sub

        Public Sub MovePrevious()
            SaveEdits()
            If mPos < 0 Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
            mPos = Math.Min(mPos, Table.Rows.Count) - 1
        End Sub

        Public Sub MoveFirst()
            SaveEdits()
            mPos = 0
        End Sub

        Public Sub AddNew()
            SaveEdits()
            mPrevPos = mPos
            mAdding = True
            mEdits = New Dictionary(Of Integer, Object)
        End Sub

        ''' <summary>Saves the new row (a duplicate key raises, the row stays pending) or the edits of the current row.</summary>
        Public Sub Update()
            If mEdits Is Nothing Then Exit Sub
            If mTableName Is Nothing Then Throw New COMException("The operation requested by the application is not supported by the provider.")
            Dim cols As New List(Of String)
            Dim vals As New List(Of Object)
            For Each kv As KeyValuePair(Of Integer, Object) In mEdits
                If mAdding AndAlso (kv.Value Is Nothing OrElse kv.Value Is DBNull.Value) Then Continue For
                cols.Add("[" & Table.Columns(kv.Key).ColumnName & "]")
                vals.Add(kv.Value)
            Next
            Dim rowid As Object
            If mAdding Then
                If cols.Count = 0 Then
                    JetSql.Execute(mCon.Db, "INSERT INTO [" & mTableName & "] DEFAULT VALUES")
                Else
                    JetSql.Execute(mCon.Db, "INSERT INTO [" & mTableName & "] (" & String.Join(",", cols) & ") VALUES (" & String.Join(",", cols.ConvertAll(Function(c) "?")) & ")", vals)
                End If
                rowid = JetSql.Load(mCon.Db, "SELECT last_insert_rowid()").Rows(0)(0)
            Else
                If cols.Count = 0 Then Exit Sub
                rowid = mRowIds(mPos)
                vals.Add(rowid)
                JetSql.Execute(mCon.Db, "UPDATE [" & mTableName & "] SET " & String.Join(",", cols.ConvertAll(Function(c) c & "=?")) & " WHERE rowid=?", vals)
            End If
            ' The saved row as the table holds it now (defaults, declared types).
            Dim saved() As Object = JetSql.Load(mCon.Db, "SELECT * FROM [" & mTableName & "] WHERE rowid=?", New Object() {rowid}).Rows(0).ItemArray
            If mAdding Then
                Table.Rows.Add(saved)
                mRowIds.Add(rowid)
                mPos = Table.Rows.Count - 1
            Else
                Table.Rows(mPos).ItemArray = saved
            End If
            mEdits = Nothing
            mAdding = False
        End Sub

        Public Sub CancelUpdate()
            If mAdding Then mPos = mPrevPos
            mEdits = Nothing
            mAdding = False
        End Sub

        Private Sub SaveEdits()
            If mEdits IsNot Nothing Then Update()
        End Sub

        Private ReadOnly Property Table As DataTable
            Get
                If mTable Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.")
                Return mTable
            End Get
        End Property

        Friend Function Ordinal(ByVal Index As Object) As Integer
            Dim i As Integer = If(TypeOf Index Is String, Table.Columns.IndexOf(CStr(Index)), CInt(Index))
            If i < 0 OrElse i >= Table.Columns.Count Then Throw New COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            Return i
        End Function

        Friend Function GetValue(ByVal i As Integer) As Object
            If mEdits IsNot Nothing AndAlso mEdits.ContainsKey(i) Then Return mEdits(i)
            If mAdding Then Return DBNull.Value
            If mPos < 0 OrElse EOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
            Return Table.Rows(mPos)(i)
        End Function

        Friend Sub SetValue(ByVal i As Integer, ByVal v As Object)
            If mEdits Is Nothing Then
                If mPos < 0 OrElse EOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
                mEdits = New Dictionary(Of Integer, Object)
            End If
            mEdits(i) = v
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly mRs As Recordset
        Friend Sub New(ByVal rs As Recordset)
            mRs = rs
        End Sub
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return New Field(mRs, mRs.Ordinal(Index))
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly mRs As Recordset
        Private ReadOnly mI As Integer
        Friend Sub New(ByVal rs As Recordset, ByVal i As Integer)
            mRs = rs
            mI = i
        End Sub
        Public Property Value As Object
            Get
                Return mRs.GetValue(mI)
            End Get
            Set(ByVal v As Object)
                mRs.SetValue(mI, v)
            End Set
        End Property
    End Class

    Public Class Command
        Public ActiveConnection As Connection
        Public CommandText As String
        Public ReadOnly Parameters As New Parameters

        Public Function CreateParameter(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal Direction As ParameterDirectionEnum, ByVal Size As Integer, ByVal Value As Object) As Parameter
            ' Only Value is kept; Name, Type, Direction and Size are dropped, whereas an ADO
            ' Parameter keeps them as properties.
            Return New Parameter With {.Value = Value}
        End Function

        ''' <summary>
        ''' Always returns Nothing; ADO's Command.Execute returns a Recordset.
        ''' </summary>
        Public Function Execute() As Recordset
            JetSql.Execute(ActiveConnection.Db, CommandText, Parameters.Values)
            Return Nothing
        End Function
    End Class

    ''' <summary>Bound to the ? marks by position, as ADO does.</summary>
    Public Class Parameters
        Friend ReadOnly Values As New List(Of Object)
        Public Sub Append(ByVal p As Parameter)
            Values.Add(p.Value)
        End Sub
    End Class

    Public Class Parameter
        Public Value As Object
    End Class
End Namespace
