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

    ''' <summary>
    ''' Runs the action while a timer answers each modal window that opens, in order: a DialogResult closes
    ''' it with that result; a String is typed as the file name of a file dialog, which is then accepted;
    ''' one more is cancelled. Returns the texts of the message boxes seen.
    ''' </summary>
    Public Function Answering(ByVal action As Action, ByVal ParamArray answers() As Object) As List(Of String)
        Dim queue As New Queue(Of Object)(answers)
        Dim seen As New List(Of String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Modal AndAlso f.Visible Then
                                       Dim textField = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       If textField IsNot Nothing Then seen.Add(CStr(textField.GetValue(f)))
                                       ' a window no answer was given for is cancelled, so that the test fails instead of hanging
                                       Dim answer As Object = If(queue.Count > 0, queue.Dequeue(), DialogResult.Cancel)
                                       If TypeOf answer Is String Then
                                           f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = CStr(answer)
                                           CType(f.AcceptButton, Button).PerformClick()
                                       Else
                                           f.DialogResult = CType(answer, DialogResult)
                                       End If
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Assert.Equal(0, queue.Count)
        Return seen
    End Function

    ''' <summary>Adds a row to a table of a database file, the values as parameters.</summary>
    Public Sub AddRow(ByVal db As String, ByVal sql As String, ByVal ParamArray values() As Object)
        Dim cn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & db)
        cn.Open()
        Dim cmd As New OleDb.OleDbCommand With {.Connection = cn, .CommandText = sql}
        For Each v As Object In values
            cmd.Parameters.AddWithValue("", v)
        Next
        cmd.ExecuteNonQuery()
        cn.Close()
    End Sub

    ''' <summary>A file or folder of the tests' sample data (beside Tests.vbproj).</summary>
    Public Function Sample(ByVal name As String) As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(d, "Tests.vbproj"))
            d = Path.GetDirectoryName(d.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Path.Combine(d, name)
    End Function

    ''' <summary>A new administrator's drive folder, made as tools/kanri.sh makes it: the shipped tree, the font link.</summary>
    Public Function AdminDrive() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "tipster-kanri-" & Guid.NewGuid.ToString("N"))
        FileIO.FileSystem.CopyDirectory(Path.Combine(F_myPath(), "admin"), d)
        Directory.CreateDirectory(Path.Combine(d, "windows/fonts"))
        Process.Start("ln", "-s /usr/share/fonts/truetype/wqy/wqy-zenhei.ttc " & Path.Combine(d, "windows/fonts/msgothic.ttc")).WaitForExit()
        Return d
    End Function

    ''' <summary>Calls one of the main form's own event handlers, as the click on its control does.</summary>
    Public Sub Handler(ByVal f As frm00Main, ByVal name As String, ByVal e As EventArgs)
        GetType(frm00Main).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f, e})
    End Sub
End Module
