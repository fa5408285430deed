Namespace My
    ''' <summary>
    ''' Under Mono, My.Computer.FileSystem.CopyFile(source, destination, UIOption, UICancelOption) hands the
    ''' file to CopyDirectory and fails (DirectoryNotFoundException); the program's CopyFile calls go to
    ''' FileIO.FileSystem.CopyFile, which copies the file as on Windows.
    ''' </summary>
    Partial Friend Class MyComputer
        Friend Shadows ReadOnly Property FileSystem As MonoFileSystem
            Get
                Return New MonoFileSystem
            End Get
        End Property

        Friend Class MonoFileSystem
            Friend Sub CopyFile(ByVal sourceFileName As String, ByVal destinationFileName As String, ByVal showUI As FileIO.UIOption, ByVal onUserCancel As FileIO.UICancelOption)
                FileIO.FileSystem.CopyFile(sourceFileName, destinationFileName, showUI, onUserCancel)
            End Sub
        End Class
    End Class
End Namespace
