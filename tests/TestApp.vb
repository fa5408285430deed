''' <summary>
''' Gives a test a fresh app folder: F_appPath() lies under a new XDG_CONFIG_HOME, and the program's own
''' appFolderCheck fills it as at a first start.
''' </summary>
Friend Module TestApp
    Public Function Fresh() As String
        Dim home As String = Path.Combine(Path.GetTempPath(), "tipster-test-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        Module6.appFolderCheck()
        Return Module5.F_appPath()
    End Function
End Module
