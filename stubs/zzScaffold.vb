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

'=== BLOCK JVLINK (issue 7) ===
Public Class JVLink_Stluct
    Public Structure JV_RA_RACE
        Public id As Object
        Public Sub SetData(ByRef s As String)
        End Sub
    End Structure
    Public Structure JV_SE_RACE_UMA
        Public id As Object
        Public Sub SetData(ByRef s As String)
        End Sub
    End Structure
    Public Structure JV_AV_INFO
        Public id As Object
        Public head As Object
        Public HappyoTime As Object
        Public Umaban As Object
        Public Bamei As Object
        Public JiyuKubun As Object
        Public Sub SetData(ByRef s As String)
        End Sub
    End Structure
    Public Structure JV_CC_INFO
        Public id As Object
        Public head As Object
        Public HappyoTime As Object
        Public CCInfoBefore As Object
        Public CCInfoAfter As Object
        Public JiyuCd As Object
        Public Sub SetData(ByRef s As String)
        End Sub
    End Structure
    Public Structure JV_BR_BREEDER
        Public head As Object
        Public BreederCode As Object
        Public BreederName As Object
        Public BreederName_Co As Object
        Public BreederNameKana As Object
        Public BreederNameEng As Object
        Public Address As Object
        Public HonRuikei As Object
        Public Sub SetData(ByRef s As String)
        End Sub
    End Structure
End Class
Namespace JVDTLabLib
    Public Interface IJVLink
    End Interface
End Namespace
Namespace AxJVDTLabLib
    Public Class AxJVLink
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize
        Public OcxState As System.Windows.Forms.AxHost.State
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public Function JVInit(ByVal k As String) As Integer
            Throw New NotImplementedException()
        End Function
        Public Function JVSetUIProperties() As Integer
            Throw New NotImplementedException()
        End Function
        Public Function JVOpen(ByVal a As String, ByVal b As String, ByVal c As Integer, ByRef d As Integer, ByRef e As Integer, ByRef f As String) As Integer
            Throw New NotImplementedException()
        End Function
        Public Function JVRead(ByRef a As String, ByRef b As Integer, ByRef c As String) As Integer
            Throw New NotImplementedException()
        End Function
        Public Function JVClose() As Integer
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
'=== END JVLINK ===
