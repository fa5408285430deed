' TEMPORARY SCAFFOLD: signatures only so that the program compiles while the real stand-ins are written.
' Each block is removed when its real stand-in lands. Nothing here is a working stand-in.

'=== BLOCK ADODB (issue 3) ===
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
        Public CommandTimeout As Integer
        Public Sub Open(Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing, Optional ByVal c As Object = Nothing, Optional ByVal d As Object = Nothing)
            Throw New NotImplementedException()
        End Sub
        Public Sub Close()
        End Sub
        Public Function Execute(ByVal sql As String, Optional ByRef a As Object = Nothing, Optional ByVal b As Object = Nothing) As Object
            Throw New NotImplementedException()
        End Function
        Public Sub BeginTrans()
        End Sub
        Public Sub CommitTrans()
        End Sub
        Public Sub RollbackTrans()
        End Sub
    End Class
    Public Class Recordset
        Public ReadOnly Property Fields(ByVal i As Object) As Object
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property RecordCount As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property EOF As Boolean
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Open(Optional ByVal a As Object = Nothing, Optional ByVal b As Object = Nothing, Optional ByVal c As Object = Nothing, Optional ByVal d As Object = Nothing, Optional ByVal e As Object = Nothing)
            Throw New NotImplementedException()
        End Sub
        Public Sub Close()
        End Sub
        Public Sub MoveNext()
        End Sub
        Public Sub MovePrevious()
        End Sub
        Public Sub MoveFirst()
        End Sub
        Public Sub AddNew()
        End Sub
        Public Sub Update()
        End Sub
        Public Sub CancelUpdate()
        End Sub
    End Class
    Public Class Command
        Public ActiveConnection As Connection
        Public CommandText As String
        Public ReadOnly Property Parameters As Object
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function CreateParameter(ByVal n As String, ByVal t As DataTypeEnum, ByVal d As ParameterDirectionEnum, ByVal s As Integer, ByVal v As Object) As Object
            Throw New NotImplementedException()
        End Function
        Public Function Execute() As Object
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
'=== END ADODB ===

