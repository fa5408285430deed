Imports System.Drawing
Imports System.Drawing.Printing

''' <summary>The index CSV export and the pages that the graph and 馬柱 print jobs draw.</summary>
Public Class PrintTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        booKanri = False
    End Sub

    <Fact>
    Public Sub CsvExportWritesARowPerRunner()
        Dim f As frm00Main = GridTests.ShowRace()
        Dim csv As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".csv")
        Dim seen = Answering(Sub() Handler(f, "指数のCSV出力ToolStripMenuItem_Click", EventArgs.Empty), csv, DialogResult.OK)
        Assert.Equal(csv & "へ出力しました", seen.Single())
        Dim lines() As String = File.ReadAllLines(csv, System.Text.Encoding.GetEncoding("shift_jis"))
        Assert.Equal({"枠番,馬番,馬名", "1,1,アルファ,80,70", "2,2,ベータ,78", "3,3,ガンマ,60", "", ""}, lines)
    End Sub

    <Fact>
    Public Sub CsvExportCancelledWritesNothing()
        Dim f As frm00Main = GridTests.ShowRace()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
        Directory.SetCurrentDirectory(dir)
        Answering(Sub() Handler(f, "指数のCSV出力ToolStripMenuItem_Click", EventArgs.Empty), DialogResult.Cancel)
        Assert.Empty(Directory.GetFiles(dir))
    End Sub

    ' Draws the print job's page (its own PrintPage routine) on a white A4-landscape bitmap at 100 dpi.
    Private Shared Function DrawPage(ByVal printModule As String) As Bitmap
        Dim page As New Bitmap(1169, 827)
        Using g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            Dim e As New PrintPageEventArgs(g, New Rectangle(100, 100, 969, 627), New Rectangle(0, 0, 1169, 827), New PageSettings())
            Type.GetType("WindowsApplication1." & printModule & ", WindowsApplication1").GetMethod("pd_PrintPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {Nothing, e})
            Assert.False(e.HasMorePages)
        End Using
        Return page
    End Function

    Private Shared Function Inked(ByVal page As Bitmap, ByVal area As Rectangle) As Boolean
        For x As Integer = area.Left To area.Right - 1 Step 3
            For y As Integer = area.Top To area.Bottom - 1 Step 3
                If page.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then Return True
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub GraphPageHoldsEveryRunnersChart()
        GridTests.ShowRace()
        Dim page As Bitmap = DrawPage("Module19")
        ' Four charts a row, each a quarter of the margin area: runners 1 to 3 in the first row, none after.
        For j As Integer = 0 To 2
            Assert.True(Inked(page, New Rectangle(100 + 242 * j + 20, 160, 200, 100)), "runner " & (j + 1))
        Next
        Assert.False(Inked(page, New Rectangle(100 + 242 * 3 + 20, 160, 200, 100)))
        Assert.False(Inked(page, New Rectangle(120, 300, 900, 300)))
    End Sub

    ' GridTests' race with runners 4 to 18, each with one 東京 run of 2024/04/28 (index 60, runner 18: 99).
    <Fact>
    Public Sub EighteenRunnersAreRankedPrintedAndNoted()
        Dim f As frm00Main = GridTests.ShowRace(Sub()
                                                    R_tousuu = 18
                                                    For i As Integer = 4 To 18
                                                        U_waku(i, 0) = Math.Min(8, (i + 1) \ 2)
                                                        U_name(i) = "ウマ" & i
                                                        GridTests.Run(i, 1, #4/28/2024#, "Ｊ東京", 0, i, 95.0F, If(i = 18, 99, 60))
                                                    Next
                                                    GridTests.TrackVariant(#4/28/2024#, 1)
                                                End Sub)
        Assert.Equal("◎", sirusi(18))
        ' five rows of charts: runners 17 and 18 alone in the fifth
        Dim page As Bitmap = DrawPage("Module19")
        Assert.True(Inked(page, New Rectangle(120, 640, 200, 80)), "runner 17")
        Assert.True(Inked(page, New Rectangle(362, 640, 200, 80)), "runner 18")
        Assert.False(Inked(page, New Rectangle(604, 640, 200, 80)))
        ' the 馬柱 picture's note under the last row
        drawPrintBacyuPicture()
        Assert.True(Inked(CType(f.Picture3.Image, Bitmap), New Rectangle(12, 2372, 600, 24)))
    End Sub

    <Fact>
    Public Sub BacyuPictureShowsGateNumbersAndOnlyRunsBeforeTheRace()
        Dim f As frm00Main = GridTests.ShowRace()
        drawPrintBacyuPicture()
        Dim first As Bitmap = CType(f.Picture3.Image.Clone(), Bitmap)
        ' runner 2's gate number, white on the black of gate 2
        Dim foundWhite As Boolean = False
        For x As Integer = 2 To 28
            For y As Integer = 162 To 285
                If first.GetPixel(x, y).R > 200 Then foundWhite = True
            Next
        Next
        Assert.True(foundWhite)

        ' The same race once runner 3 has run again after it: its row of past runs is unchanged.
        GridTests.ShowRace(Sub()
                               GridTests.Run(3, 2, #2/18/2024#, "Ｊ東京", 1, 5, 96.5F, 60)
                               GridTests.Run(3, 1, #6/2/2024#, "Ｊ東京", 0, 1, 0, 0)
                           End Sub)
        drawPrintBacyuPicture()
        Dim second As Bitmap = CType(f.Picture3.Image, Bitmap)
        For x As Integer = 700 To 2899 Step 5
            For y As Integer = 290 To 416 Step 5
                Assert.Equal(first.GetPixel(x, y), second.GetPixel(x, y))
            Next
        Next
    End Sub

    <Fact>
    Public Sub BacyuPageHoldsTheRaceCard()
        GridTests.ShowRace()
        drawPrintBacyuPicture()
        Dim page As Bitmap = DrawPage("Module20")
        Assert.True(Inked(page, New Rectangle(100, 100, 969, 627)))
        Assert.False(Inked(page, New Rectangle(0, 0, 1169, 90)))
    End Sub
End Class
