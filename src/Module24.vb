' Turns the JPEGs that Module23's picAll wrote to Out\ into one landscape A4 PDF named after the
' date in frm02Kanri's textbox. The first page holds an info table and a legend image. Then each
' filled CSV slot, in file order, gets its own page with its JPEG. Its own readKaisai refills
' separate copies of the folder paths and arrays, so both modules must point at the same folders.
' It has to run after the JPEGs exist, which is why modPdfJra calls it last.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Module Module24

    ' modPdfJra (Module23) の 00.csv と Out\ の JPEG を読む：Module23 と同じフォルダ
    Private strJarFolder As String = F_kanriDrive() & "\VB\jraSpGraphDataLab\Picture\"            'JRA-VAN用pdf
    Private strPdfFolder As String = F_kanriDrive() & "\VB\NarTipsterGOLD\PDF_JRA\"
    ''' <summary>
    ''' Separate from Module23's arrays of the same names; this module's readKaisai refills them, so
    ''' this routine does not depend on Module23 having loaded anything.
    ''' </summary>
    Private strKaiZyo(50) As String
    Private intRno(50) As Integer
    Private intRtousuu(50) As Integer
    Private strInfo(50) As String

    Public Sub pdfZyoCreatJra()
        Dim doc As Document
        Dim cell As Cell
        Dim myFont As iTextSharp.text.Font = Nothing
        Dim fs As FileStream
        Dim img As iTextSharp.text.Image
        Dim data As ArrayList
        Dim tarDate As Date
        Dim yoby As String

        readKaisai()

        ' Parsed again from the textbox; the yyyyMMdd format makes the file name JRA followed by
        ' eight digits.
        tarDate = frm02Kanri.TextBox1.Text
        '作成する文書
        doc = New Document(PageSize.A4.Rotate())

        Dim pdfFileName = strPdfFolder & "JRA" & Format(tarDate, "yyyyMMdd") & ".pdf"
        '借りたお紙にpdfデータを書きこむ
        fs = New FileStream(pdfFileName, FileMode.Create, FileAccess.Write)

        ' The writer has to be attached before doc.Open, or the content never reaches fs.
        PdfWriter.GetInstance(doc, fs)

        doc.AddTitle(Format(tarDate, "yy/MM/dd") & "JRA")
        doc.AddAuthor("Sample Author/競馬予想サンプル")
        '文書を開く
        doc.Open()

        'フォントの作成
        myFont = New iTextSharp.text.Font(BaseFont.CreateFont(F_kanriDrive() & "\windows\fonts\msgothic.ttc,0", BaseFont.IDENTITY_H, BaseFont.EMBEDDED), 18)

        '======================================================ページ１

        doc.NewPage()
        '項目テーブル
        '２列セル数
        Dim eTable As New Table(2)
        '幅
        eTable.Width = 100
        '列幅指定（セル数分設定）
        eTable.Widths = New Single(1) {0.25F, 0.75F}
        'デフォルトは左それぞれの表を決める
        eTable.DefaultHorizontalAlignment = Element.ALIGN_CENTER
        eTable.DefaultVerticalAlignment = Element.ALIGN_MIDDLE
        'セルの余白指定
        eTable.Padding = 3
        'セルの間の余白指定
        eTable.Spacing = 0
        eTable.BorderColor = New BaseColor(0, 0, 0)             '線の色

        cell = New Cell(New Phrase("title", myFont))
        cell.GrayFill = 0.8
        eTable.AddCell(cell)

        cell = New Cell(New Phrase(Format(tarDate, "yyyy年M月d日 中央競馬の指数"), myFont))
        cell.GrayFill = 0.6
        eTable.AddCell(cell)

        '制作情報            
        data = New ArrayList
        data.Add(New String() {"作成者", "Sample Author/競馬予想サンプル"})
        data.Add(New String() {"提供日", Format(Now(), "yyyy年M月d日")})
        data.Add(New String() {"URL", "http://www.tipster.example/"})
        ' Each pair becomes one row: the label keeps the table's centred default, and the value is
        ' right-aligned.
        For Each table As String() In data
            cell = New Cell(New Phrase(table(0), myFont))
            eTable.AddCell(cell)

            cell = New Cell(New Phrase(table(1), myFont))
            cell.HorizontalAlignment = Element.ALIGN_RIGHT
            eTable.AddCell(cell)
        Next
        doc.Add(eTable)

        myFont = New iTextSharp.text.Font(BaseFont.CreateFont(F_kanriDrive() & "\windows\fonts\msgothic.ttc,0", BaseFont.IDENTITY_H, BaseFont.EMBEDDED), 14)
        doc.Add(New Paragraph("", myFont))
        doc.Add(New Paragraph("□グラフ凡例", myFont))

        yoby = F_kanriDrive() & "\VB\NarTipsterGOLD\PDF\graphMoto.jpg"

        ' The legend image is scaled to 70 percent of its size on the first page.
        img = Image.GetInstance(yoby)
        img.ScalePercent(70)
        doc.Add(img)

        ' Walks the slots in CSV order from 1 and skips empty ones. Each listed row adds one page
        ' with its Out\ JPEG at 26 percent, and that file must already exist or GetInstance fails.
        For i As Integer = 1 To 50
            If strKaiZyo(i) <> "" Then
                doc.NewPage()    '次の枚数『昔のお紙捨てて次のお紙を借りる

                yoby = strPdfFolder & "Out\" & strKaiZyo(i) & Format(intRno(i), "00") & ".jpg"
                img = Image.GetInstance(yoby)
                img.ScalePercent(26)
                doc.Add(img)
            End If
        Next

        '最終処理
        doc.Close()
        fs.Close()  ' iTextSharp.LGPLv2.Core の doc.Close はファイルを閉じない
    End Sub

    Private Sub readKaisai()
        Dim i As Integer
        ' Emptied first, so that no line of an earlier, longer 00.csv is left behind.
        ReDim strKaiZyo(50), intRno(50), intRtousuu(50), strInfo(50)
        Dim s1 As New System.IO.StreamReader(strJarFolder & "00.csv", System.Text.Encoding.GetEncoding("shift_jis"))
        Dim buf As String
        buf = s1.ReadLine

        Do Until buf = ""
            i = i + 1
            Dim strA() As String = Split(buf, ",")
            strKaiZyo(i) = strA(0)
            intRno(i) = strA(1)
            intRtousuu(i) = strA(2)
            strInfo(i) = strA(3)

            buf = s1.ReadLine
        Loop

        s1.Close()
    End Sub

End Module
