''' <summary>
''' Prints the race's per-runner charts on one landscape A4 sheet. printGraph sets up a
''' PrintDocument and a page-setup dialog. Its PrintPage handler lays the charts out in a grid under
''' a one-line header taken from frm00Main.Label1. For each runner the handler calls drawGraph and
''' then copies frm00Main.Picture1.Image into that runner's cell, so each cell shows whatever
''' Picture1 holds right after drawGraph for that runner.
''' </summary>
Module Module19

    Private printingText As String
    Private printingPosition As Integer
    Private printFont As Font

    Public Sub printGraph()

        ' Without an image there is nothing to print, so the user gets an error box and no
        ' document is created.
        If frm00Main.Picture1.Image Is Nothing Then
            MessageBox.Show("レースが読込まれていません。", "エラー", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim ps As Drawing.Printing.PaperSize

        Dim pd As New Drawing.Printing.PrintDocument

        Dim indexA4 As Drawing.Printing.PaperKind = Drawing.Printing.PaperKind.A4

        Dim foundA4 As Boolean = False

        ' The loop does not stop at a match, so the last A4 entry wins; if the printer lists none,
        ' its own default paper size stays.
        For Each ps In pd.PrinterSettings.PaperSizes
            If ps.Kind = indexA4 Then
                pd.DefaultPageSettings.PaperSize = ps
                foundA4 = True
            End If
        Next

        ' Landscape is set before the dialog opens, so the dialog shows it as the starting choice
        ' and the user can still change it.
        pd.DefaultPageSettings.Landscape = True

        AddHandler pd.PrintPage, _
        New Drawing.Printing.PrintPageEventHandler(AddressOf pd_PrintPage)

        Dim realPage As New PageSetupDialog()
        realPage.Document = pd
        If realPage.ShowDialog() = DialogResult.OK Then
            pd.Print()
        End If
        ' Print runs the whole job before it returns, so both objects can be freed here.
        realPage.Dispose() : pd.Dispose()

    End Sub
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)

        Dim heightTitle As Integer = 10

        Dim PrintFont1 As Font = New Font("MS UI Gothic", 6)

        Dim writei As Integer

        Dim targetImageX As Integer
        Dim targetImageY As Integer

        ' The charts form four columns by four rows (five rows for more than 16 runners), so a
        ' margin area 1000 wide gives cells 250 wide.
        targetImageX = CInt(e.MarginBounds.Width / 4)
        ' IIf yields an Object, so the quotient is a Double that CInt rounds to even: a 650-high
        ' area gives 162 per row for up to 16 runners (162.5) and 130 per row above 16.
        targetImageY = CInt(e.MarginBounds.Height / IIf(R_tousuu > 16, 5, 4))


        Dim writeText As String

        Dim xwidth2 As Integer = e.MarginBounds.Left
        Dim yheight2 As Integer = e.MarginBounds.Top


        '最後の次の行を除去する
        writeText = frm00Main.Label1.Text
        ' The header is drawn as a single line at the top-left margin, in a 6-point font so that
        ' it fits in the drop given by heightTitle.
        writeText = writeText.Replace(vbCr, "").Replace(vbLf, "")

        e.Graphics.DrawString(writeText, PrintFont1, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top)

        For j As Integer = 1 To R_tousuu

            ' The cell below is filled from Picture1 as it stands after this call, so the call
            ' must come before DrawImage.
            drawGraph(j)

            ' heightTitle is a drop of 10 hundredths of an inch below the header. Runner 6 lands in
            ' column 2, row 2, and runner 17 in column 1, row 5.
            Select Case j
                Case 1, 2, 3, 4
                    xwidth2 = e.MarginBounds.Left + targetImageX * (j - 1)
                    yheight2 = e.MarginBounds.Top + heightTitle
                Case 5, 6, 7, 8
                    xwidth2 = e.MarginBounds.Left + targetImageX * (j - 5)
                    yheight2 = e.MarginBounds.Top + targetImageY * 1 + heightTitle
                Case 9, 10, 11, 12
                    xwidth2 = e.MarginBounds.Left + targetImageX * (j - 9)
                    yheight2 = e.MarginBounds.Top + targetImageY * 2 + heightTitle
                Case 13, 14, 15, 16
                    xwidth2 = e.MarginBounds.Left + targetImageX * (j - 13)
                    yheight2 = e.MarginBounds.Top + targetImageY * 3 + heightTitle
                Case 17, 18
                    xwidth2 = e.MarginBounds.Left + targetImageX * (j - 17)
                    yheight2 = e.MarginBounds.Top + targetImageY * 4 + heightTitle
            End Select

            ' The chart is stretched to fill the whole cell, so its proportions follow the cell
            ' and not the source image.
            e.Graphics.DrawImage(frm00Main.Picture1.Image, xwidth2, yheight2, targetImageX, targetImageY)

        Next

        ' All runners fit on one sheet, so printing ends after this page.
        e.HasMorePages = False
        PrintFont1.Dispose()

    End Sub

End Module
