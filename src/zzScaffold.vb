' TEMPORARY SCAFFOLD: signatures only so that the program compiles while the real parts are written.
' Each block is removed when its real part lands. Nothing here is working code.

'=== BLOCK subBabaFile (issue 9) ===
Module zzScaffoldBaba
    Public Sub subBabaFile()
        Throw New NotImplementedException()
    End Sub
End Module
'=== END subBabaFile ===

