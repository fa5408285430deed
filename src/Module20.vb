''' <summary>
''' Prints one prepared picture, frm00Main.Picture3, stretched across the margins of a single
''' landscape A4 page. printBacyu calls drawPrintBacyuPicture and then runs the same paper and
''' page-setup steps as the chart printout. The PrintPage handler reads Picture3 only when printing
''' starts.
''' </summary>
Module Module20

    Private printingText As String
    Private printingPosition As Integer
    Private printFont As Font

    Public Sub printBacyu()

        If frm00Main.Picture1.Image Is Nothing Then
            MessageBox.Show("レースが読込まれていません。", "エラー", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' This runs before the dialog, so whatever it leaves in Picture3 is what the handler
        ' prints.
        drawPrintBacyuPicture()

        Dim ps As Drawing.Printing.PaperSize

        Dim pd As New Drawing.Printing.PrintDocument

        Dim indexA4 As Drawing.Printing.PaperKind = Drawing.Printing.PaperKind.A4

        Dim foundA4 As Boolean = False

        For Each ps In pd.PrinterSettings.PaperSizes
            If ps.Kind = indexA4 Then
                pd.DefaultPageSettings.PaperSize = ps
                foundA4 = True
            End If
        Next

        pd.DefaultPageSettings.Landscape = True

        AddHandler pd.PrintPage, _
        New Drawing.Printing.PrintPageEventHandler(AddressOf pd_PrintPage)

        Dim realPage As New PageSetupDialog()
        realPage.Document = pd
        If realPage.ShowDialog() = DialogResult.OK Then
            pd.Print()
        End If

        ' Picture3 is hidden whether the dialog was accepted or cancelled.
        frm00Main.Picture3.Visible = False

    End Sub
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)

        Dim xwidth2 As Integer = e.MarginBounds.Left
        Dim yheight2 As Integer = e.MarginBounds.Top


        ' The image is scaled to the margin rectangle, so its proportions are not kept.
        e.Graphics.DrawImage(frm00Main.Picture3.Image, e.MarginBounds)

        e.HasMorePages = False

    End Sub

End Module
