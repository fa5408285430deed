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

'=== BLOCK grids (issue 5) ===
Module zzScaffoldGrids
    Public Sub writeGraphGrid()
    End Sub
    Public Sub iniBunseki()
    End Sub
End Module
'=== END grids ===

'=== BLOCK frm02Kanri (issue 10) ===
Public Class frm02Kanri
    Inherits System.Windows.Forms.Form
    Friend TextBox1 As New TextBox
    Friend TextBox3 As New TextBox
    Friend TextBox4 As New TextBox
    Friend cmbTarNen As New ComboBox
    Friend cmbInstaHyodai As New ComboBox
    Friend txtInstHyoudai As New TextBox
    Friend StatusLabel1 As New ToolStripStatusLabel
End Class
'=== END frm02Kanri ===
