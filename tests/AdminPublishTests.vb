Imports iTextSharp.text.pdf

''' <summary>
''' The administrator's publishing jobs on frm02Kanri: JRA graph PDF (modPdfJra), free-race publication
''' (FreeWeb, which ends in the SNS material modTwitterZenba) and SNS material (modTwitter), on the
''' administrator's drive as shipped (src/admin), with a small race put into the globals.
''' </summary>
Public Class AdminPublishTests
    Implements IDisposable

    ' One drive folder for the whole run: Module23/24 take their folders from F_kanriDrive() once.
    Private Shared ReadOnly Drive As String = TestApp.AdminDrive()

    Public Sub New()
        TestApp.Fresh()
        NameDrive()
    End Sub

    Private Shared Sub NameDrive()
        Call New cIni(F_appPath() & "\Jra.ini").SetIniString("SpAnalyzer", "KanriDrive", Drive)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        booKanri = False
    End Sub

    Private Shared Function Kanri() As frm02Kanri
        Return WindowsApplication1.My.MyProject.Forms.frm02Kanri
    End Function

    Private Shared Function OnDrive(ByVal p As String) As String
        Return Path.Combine(Drive, p)
    End Function

    ' GridTests' race (1R) with a fourth runner, a newcomer, and the marks ◎○▲△: the SNS texts read the
    ' first four rows of the analysis grid.
    Private Shared Function ShowRace4() As frm00Main
        Dim f As frm00Main = GridTests.ShowRace()
        NameDrive()
        R_tousuu = 4
        R_no = 1
        R_name = "サンプル特別"
        U_waku(4, 0) = 4
        U_name(4) = "デルタ"
        sirusi(1) = "◎" : sirusi(2) = "○" : sirusi(3) = "▲" : sirusi(4) = "△"
        drawPrintBacyu()
        writeGraphGrid()
        iniBunseki()
        Return f
    End Function

    <Fact>
    Public Sub PdfJraHasAPagePerRaceOfThePictureList()
        Kanri().TextBox1.Text = "2024/05/26"
        Assert.Equal({"complet!!"}, Answering(AddressOf modPdfJra, DialogResult.OK))
        Dim reader As New PdfReader(OnDrive("VB/NarTipsterGOLD/PDF_JRA/JRA20240526.pdf"))
        ' the cover, then 東京11R of 00.csv
        Assert.Equal(2, reader.NumberOfPages)
        reader.Close()

        ' a list of two races, then the shipped list of one again: one page a race of the list run
        Dim list As String = OnDrive("VB/jraSpGraphDataLab/Picture/00.csv")
        Dim shipped() As Byte = File.ReadAllBytes(list)
        For Each lines As Integer In {2, 1}
            File.WriteAllText(list, String.Concat(Enumerable.Repeat("05,11,2,東京11R" & vbCrLf, lines)), Text.Encoding.GetEncoding("shift_jis"))
            Answering(AddressOf modPdfJra, DialogResult.OK)
            reader = New PdfReader(OnDrive("VB/NarTipsterGOLD/PDF_JRA/JRA20240526.pdf"))
            Assert.Equal(1 + lines, reader.NumberOfPages)
            reader.Close()
        Next
        File.WriteAllBytes(list, shipped)
    End Sub

    <Fact>
    Public Sub PdfJraWithoutDateAsksForOne()
        Kanri().TextBox1.Text = ""
        Assert.Equal({"select date!!"}, Answering(AddressOf modPdfJra, DialogResult.OK))
    End Sub

    <Fact>
    Public Sub FreeWebPublishesTheRace()
        ShowRace4()
        Kanri().txtInstHyoudai.Text = "テスト賞"
        FreeWeb()
        Dim html As String = File.ReadAllText(OnDrive("VB/NewHP/free.html"))
        Assert.Contains("<p>Ｊ東京競馬予想：5/26 テスト賞</a>", html)
        Assert.Contains("freejra/24052605.pdf", html)
        Assert.True(File.Exists(OnDrive("VB/NewHP/freejra/24052605.pdf")))
        Dim zenba As String = File.ReadAllText(OnDrive("VB/Shop/TwitterZenba/ZenbaOut.txt"))
        Assert.Contains("5/26 Ｊ東京 1R テスト賞", zenba)
        Assert.Contains("◎1番アルファ", zenba)
        Assert.True(File.Exists(OnDrive("VB/Shop/TwitterZenba/02-15guraph1.jpg")))
    End Sub

    <Fact>
    Public Sub TwitterWritesGraphsAndTexts()
        ShowRace4()
        modTwitter()
        Dim text As String = File.ReadAllText(OnDrive("VB/NewHP/Twitter/out.txt"))
        Assert.Contains("5月26日 東京競馬場 1R サンプル特別", text)
        Assert.Contains("◎1番アルファ", text)
        Assert.Contains("△4番デルタ", text)
        For Each name As String In {"guraph1", "guraph2", "guraph3", "sisuu"}
            Assert.True(File.Exists(OnDrive("VB/NewHP/Twitter/" & name & ".jpg")), name)
        Next

        ' the next race: no runner holds △, so no text names デルタ
        ShowRace4()
        sirusi(4) = ""
        modTwitter()
        Assert.DoesNotContain("4番デルタ", File.ReadAllText(OnDrive("VB/NewHP/Twitter/out.txt")))
    End Sub
End Class
