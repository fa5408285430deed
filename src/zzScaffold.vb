' TEMPORARY SCAFFOLD: signatures only so that the program compiles while the real parts are written.
' Each block is removed when its real part lands. Nothing here is working code.

'=== BLOCK ZclsDBImport (issue 7) ===
Public Class ZclsDBImport
    Public Sub SetData(ByRef s As String, ByVal n As Integer)
        Throw New NotImplementedException()
    End Sub
    Public Sub ClearData(ByVal s As String)
        Throw New NotImplementedException()
    End Sub
    Public Sub Close()
    End Sub
    Public Sub Dispose()
    End Sub
End Class
'=== END ZclsDBImport ===

