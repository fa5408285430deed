' Fills the main form's meeting drop-down with the meeting days of the year typed or chosen in
' cmbTarZyo, and preselects one entry. Each entry shows the date, the F_chengeYoubi text and the
' venue code run through convZyo. modKaisaiWrite picks one of two loaders by booJraVan. Each
' loader reads a table through Jet OLE DB into a DataSet, filters it with a DataView, then scans a
' fixed 501-slot date array to choose the entry to show. Any exception ends in a message box
' instead of propagating to the caller.
Option Strict Off
Option Explicit On
Imports OleDb
Module Module4
    ''' <summary>
    ''' booJraVan False uses modKaisaiWriteFree and True uses modKaisaiWriteJRA; both write only to
    ''' frm00Main.ComboBox1.
    ''' </summary>
    Sub modKaisaiWrite()


        Select Case booJraVan
            Case False
                Call modKaisaiWriteFree()
            Case True
                Call modKaisaiWriteJRA()
        End Select


    End Sub
    Private Sub modKaisaiWriteJRA()
        Dim objCon As OleDbConnection
        Dim objDataAdapter As OleDbDataAdapter
        Dim objDataSet As DataSet
        Dim objDataView As DataView
        Dim strSQL As String = Nothing   'SQL文字列
        ' Slots 0 to 500 hold the dates and venue texts of the listed rows. Every slot starts at
        ' 2000/1/1, so unused slots are never later than Now and cannot trigger the selection scan
        ' below.
        Dim dateKaisai(500) As Date
        Dim strZyoCD02(500) As String
        For intI As Integer = 0 To 500
            dateKaisai(intI) = "2000/1/1"
            strZyoCD02(intI) = ""
        Next
        Try
            '開催情報の月日をセレクトボックスに表示する
            ''データベース接続の設定
            objCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & F_appPath() & "\narbase.dat;Persist Security Info=True;Jet OLEDB:Database Password=<DB_PASSWORD>")
            ''SQL文の作成
            strSQL = "SELECT * FROM T_kaisai ORDER BY Year,MonthDay,JyoCD"

            objDataAdapter = New OleDbDataAdapter(strSQL, objCon)
            objDataSet = New DataSet("dsBaba")
            objDataAdapter.Fill(objDataSet, "dsBaba")
            '条件
            strSQL = "Year = '" & Replace(frm00Main.cmbTarZyo.Text, "'", "''") & "'"
            objDataView = New DataView(objDataSet.Tables("dsBaba"), strSQL, "", DataViewRowState.CurrentRows)
            frm00Main.ComboBox1.Items.Clear()
            If objDataView.Count > 0 Then
                Dim i As Integer
                For i = 0 To objDataView.Count - 1
                    ' MonthDay is split as two month characters and two day characters. For
                    ' example, "0315" with Year "Y" gives the text Y/03/15, which Option Strict
                    ' Off converts to a Date.
                    dateKaisai(i) = objDataView.Item(i).Item("Year") & "/" & Mid(objDataView.Item(i).Item("MonthDay"), 1, 2) & "/" & Mid(objDataView.Item(i).Item("MonthDay"), 3, 2)
                    strZyoCD02(i) = convZyo(objDataView.Item(i).Item("JyoCD"))
                    frm00Main.ComboBox1.Items.Add(Format(dateKaisai(i) & F_chengeYoubi(dateKaisai(i)) & "-" & strZyoCD02(i), ""))
                Next
            Else
                ' With no rows for that year, the list stays empty and the current selection text
                ' is left untouched.
                Exit Sub
            End If
            objCon.Close()

            '現在からもっとも早い日時を使用する
            Dim intI_today As Integer
            ' At index 1, the first entry is selected as a fallback. After that, the first
            ' later-than-now date at index i selects entry i-1. For example, with ascending days
            ' 1, 8 and 15 and now on day 10, index 2 is the first future date, so entry 1 (day 8)
            ' is shown. If no listed day lies after now, the fallback stays.
            For intI_today = 0 To 500
                If intI_today = 1 Then
                    frm00Main.ComboBox1.Text = Format(dateKaisai(intI_today - 1) & F_chengeYoubi(dateKaisai(intI_today - 1)) & "-" & strZyoCD02(intI_today - 1), "")
                End If
                If dateKaisai(intI_today) > Now And intI_today > 0 Then
                    frm00Main.ComboBox1.Text = Format(dateKaisai(intI_today - 1) & F_chengeYoubi(dateKaisai(intI_today - 1)) & "-" & strZyoCD02(intI_today - 1), "")
                    Exit For
                End If


            Next

        Catch ex As Exception
            ' Covers any failure in the whole sequence: opening the database, a missing table or
            ' column, or an unconvertible date. It shows the message asking for the newest
            ' information file.
            MsgBox("開催情報を読込めません、最新のGOLD情報ファイルに更新してください。")
        End Try

    End Sub
    ''' <summary>
    ''' Repeats the modKaisaiWriteJRA steps against kaisai.mdb, using table kaisai with column
    ''' Year02 in place of Year.
    ''' </summary>
    Private Sub modKaisaiWriteJRA_bak()
        Dim objCon As OleDbConnection
        Dim objDataAdapter As OleDbDataAdapter
        Dim objDataSet As DataSet
        Dim objDataView As DataView
        Dim strSQL As String = Nothing   'SQL文字列
        Dim dateKaisai(500) As Date
        Dim strZyoCD02(500) As String
        For intI As Integer = 0 To 500
            dateKaisai(intI) = "2000/1/1"
            strZyoCD02(intI) = ""
        Next
        Try
            '開催情報の月日をセレクトボックスに表示する
            ''データベース接続の設定
            objCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & F_appPath() & "\kaisai.mdb;Persist Security Info=True;Jet OLEDB:Database Password=")
            ''SQL文の作成
            strSQL = "SELECT * FROM kaisai ORDER BY Year02 DESC,MonthDay DESC,JyoCD"

            objDataAdapter = New OleDbDataAdapter(strSQL, objCon)
            objDataSet = New DataSet("dsBaba")
            objDataAdapter.Fill(objDataSet, "dsBaba")
            '条件
            strSQL = "Year02 = '" & Replace(frm00Main.cmbTarZyo.Text, "'", "''") & "'"
            objDataView = New DataView(objDataSet.Tables("dsBaba"), strSQL, "", DataViewRowState.CurrentRows)
            frm00Main.ComboBox1.Items.Clear()
            If objDataView.Count > 0 Then
                Dim i As Integer
                For i = 0 To objDataView.Count - 1
                    dateKaisai(i) = objDataView.Item(i).Item("Year02") & "/" & Mid(objDataView.Item(i).Item("MonthDay"), 1, 2) & "/" & Mid(objDataView.Item(i).Item("MonthDay"), 3, 2)
                    strZyoCD02(i) = convZyo(objDataView.Item(i).Item("JyoCD"))
                    frm00Main.ComboBox1.Items.Add(Format(dateKaisai(i) & F_chengeYoubi(dateKaisai(i)) & "-" & strZyoCD02(i), ""))
                Next
            Else
                Exit Sub
            End If
            objCon.Close()

            '現在からもっとも早い日時を使用する
            Dim intI_today As Integer
            For intI_today = 0 To 500
                If intI_today = 1 Then
                    frm00Main.ComboBox1.Text = Format(dateKaisai(intI_today - 1) & F_chengeYoubi(dateKaisai(intI_today - 1)) & "-" & strZyoCD02(intI_today - 1), "")
                End If
                If dateKaisai(intI_today) > Now And intI_today > 0 Then
                    frm00Main.ComboBox1.Text = Format(dateKaisai(intI_today - 1) & F_chengeYoubi(dateKaisai(intI_today - 1)) & "-" & strZyoCD02(intI_today - 1), "")
                    Exit For
                End If


            Next

        Catch ex As Exception
            MsgBox("開催情報を読込めません、最新のGOLD情報ファイルに更新してください。")
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as modKaisaiWriteJRA, but it reads the year, month-day and venue code by column
    ''' position instead of by name.
    ''' </summary>
    Private Sub modKaisaiWriteFree()
        Dim objCon As OleDbConnection
        Dim objDataAdapter As OleDbDataAdapter
        Dim objDataSet As DataSet
        Dim objDataView As DataView
        Dim strSQL As String = Nothing   'SQL文字列
        Dim dateKaisai(500) As Date
        Dim strZyoCD02(500) As String
        For intI As Integer = 0 To 500
            dateKaisai(intI) = "2000/1/1"
            strZyoCD02(intI) = ""
        Next
        Try
            '開催情報の月日をセレクトボックスに表示する
            ''データベース接続の設定
            objCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & F_appPath() & "\narbase.dat;Persist Security Info=True;Jet OLEDB:Database Password=<DB_PASSWORD>")
            ''SQL文の作成
            strSQL = "SELECT * FROM T_kaisai  ORDER BY Year DESC,MonthDay"

            objDataAdapter = New OleDbDataAdapter(strSQL, objCon)
            objDataSet = New DataSet("dsBaba")
            objDataAdapter.Fill(objDataSet, "dsBaba")
            '条件
            strSQL = "Year = '" & Replace(frm00Main.cmbTarZyo.Text, "'", "''") & "'"
            objDataView = New DataView(objDataSet.Tables("dsBaba"), strSQL, "", DataViewRowState.CurrentRows)
            frm00Main.ComboBox1.Items.Clear()
            If objDataView.Count > 0 Then
                Dim i As Integer
                For i = 0 To objDataView.Count - 1
                    ' Column positions 3, 4 and 5 are used as year, MonthDay and venue code.
                    ' Changing the column layout of T_kaisai would shift these values.
                    dateKaisai(i) = objDataView.Item(i).Item(3) & "/" & Mid(objDataView.Item(i).Item(4), 1, 2) & "/" & Mid(objDataView.Item(i).Item(4), 3, 2)
                    strZyoCD02(i) = convZyo(objDataView.Item(i).Item(5))
                    frm00Main.ComboBox1.Items.Add(Format(dateKaisai(i) & F_chengeYoubi(dateKaisai(i)) & "-" & strZyoCD02(i), ""))
                Next
            Else
                Exit Sub
            End If
            objCon.Close()

            '現在からもっとも早い日時を使用する
            Dim intI_today As Integer
            For intI_today = 0 To 500
                If intI_today = 1 Then
                    frm00Main.ComboBox1.Text = Format(dateKaisai(intI_today - 1) & F_chengeYoubi(dateKaisai(intI_today - 1)) & "-" & strZyoCD02(intI_today - 1), "")
                End If
                If dateKaisai(intI_today) > Now And intI_today > 0 Then
                    frm00Main.ComboBox1.Text = Format(dateKaisai(intI_today - 1) & F_chengeYoubi(dateKaisai(intI_today - 1)) & "-" & strZyoCD02(intI_today - 1), "")
                    Exit For
                End If


            Next

        Catch ex As Exception
            ' Same message as the other loaders. The combo keeps whatever items were added before
            ' the failure.
            MsgBox("開催情報を読込めません、最新のGOLD情報ファイルに更新してください。")
        End Try

    End Sub
End Module
