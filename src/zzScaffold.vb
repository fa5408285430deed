' TEMPORARY SCAFFOLD: signatures only so that the program compiles while the real parts are written.
' Each block is removed when its real part lands. Nothing here is working code.

'=== BLOCK cIni ZclsCodeConv (issue 4) ===
Public Class cIni
    Public Sub New(ByVal path As String)
    End Sub
    Public Function GetIniString(ByVal s As String, ByVal k As String, ByVal d As String) As String
        Return d
    End Function
    Public Sub SetIniString(ByVal s As String, ByVal k As String, ByVal v As String)
        Throw New NotImplementedException()
    End Sub
End Class
Public Class ZclsCodeConv
    Public FileName As String
    Public Function GetCodeName(ByVal t As String, ByVal c As String, ByVal n As Object) As String
        Throw New NotImplementedException()
    End Function
End Class
'=== END cIni ZclsCodeConv ===

'=== BLOCK subBabaFile (issue 9) ===
Module zzScaffoldBaba
    Public Sub subBabaFile()
        Throw New NotImplementedException()
    End Sub
End Module
'=== END subBabaFile ===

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
