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

    <Fact>
    Public Sub BacyuPageHoldsTheRaceCard()
        GridTests.ShowRace()
        drawPrintBacyuPicture()
        Dim page As Bitmap = DrawPage("Module20")
        Assert.True(Inked(page, New Rectangle(100, 100, 969, 627)))
        Assert.False(Inked(page, New Rectangle(0, 0, 1169, 90)))
    End Sub
End Class
