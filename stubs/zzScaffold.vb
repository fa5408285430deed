' TEMPORARY SCAFFOLD: signatures only so that the program compiles while the real stand-ins are written.
' Each block is removed when its real stand-in lands. Nothing here is a working stand-in.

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
