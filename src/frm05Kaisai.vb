''' <summary>
''' A click on a race cell closes the window and reads that race using the venue, the date from
''' Label1 and the column number. The two buttons call kaisaiWritePre and kaisaiWriteNext.
''' </summary>
Public Class frm05Kaisai

    Private Sub gridKaisai_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridKaisai.CellClick
        Dim sKaisaiDate As Date
        Dim sPlace As String
        Dim iRaceNo As Integer

        ' The venue-name column and the header cells name no race: the window stays open.
        If e.RowIndex < 0 Or e.ColumnIndex < 1 Then Exit Sub

        ' クリックされたセルの列インデックス取得
        iRaceNo = e.ColumnIndex

        ' The column index serves as the race number, so a click in column 3 reads race 3.
        sPlace = CStr(gridKaisai.Item(0, e.RowIndex).Value)

        sPlace = sPlace.Trim()
        ' Only the first two characters are kept, e.g. " 東京 " trims to "東京".
        sPlace = Mid(sPlace, 1, 2)

        ' CDate throws if Label1 does not hold a parseable date.
        sKaisaiDate = CDate(Label1.Text)

        ' Close does not stop this handler, so the race read below still runs after the window is
        ' gone.
        Me.Close()

        ' booJraVan alone decides which of the two readers gets the same three values.
        Select Case booJraVan
            Case False
                Call funRaceRead(sPlace, sKaisaiDate, iRaceNo)
            Case True
                Call funRaceReadJRA(sPlace, sKaisaiDate, iRaceNo)
        End Select

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call kaisaiWritePre()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Call kaisaiWriteNext()
    End Sub
End Class
