' Builds landscape A4 PDFs from JPEG files with iTextSharp. pdfZyoCreat writes a venue's day file:
' a cover table and a legend image, then, for each race from startNo to tarRno, one page of its
' bacyu image and one or two pages of its graph images, all read from the PDF folder under
' dbDirectory. outJpegBacyu and outJpegGraph redraw a frm00Main picture box through
' drawPrintBacyuPicture or drawAllGraph, save its image as JPEG and release it. pdfBacyu and
' pdfGraph each place test.jpg on a single page.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Module Module22

    Sub pdfZyoCreat(ByVal tarDate As Date, ByVal tarZyo As String, ByVal tarRno As Integer, _
                    ByVal zyunkaiNo As Integer, ByVal startNo As Integer)
        Dim dbDirectory As String = F_kanriDrive() & "\VB\JraSpAnalyzerGOLD\認証\"
        Dim shopDirectory As String = F_kanriDrive() & "\VB\Shop"
        Dim RR As Integer
        Dim zFileName As String
        zFileName = ""
        ' A Ｊ-prefixed venue maps to an ASCII file stem; any other venue leaves the stem empty, so
        ' that file is named by date alone.
        Select Case tarZyo
            Case "Ｊ札幌"
                zFileName = "Jsaxtuporo"
            Case "Ｊ函館"
                zFileName = "Jhakodate"
            Case "Ｊ福島"
                zFileName = "Jhukusima"
            Case "Ｊ新潟"
                zFileName = "Jniigata"
            Case "Ｊ東京"
                zFileName = "Jtokyo"
            Case "Ｊ中山"
                zFileName = "Jnakayama"
            Case "Ｊ中京"
                zFileName = "Jcyuukyou"
            Case "Ｊ京都"
                zFileName = "Jkyoto"
            Case "Ｊ阪神"
                zFileName = "Jhansin"
            Case "Ｊ小倉"
                zFileName = "Jkokura"
        End Select
        Dim zFile As String
        ' startNo 1 writes the full-day file, and any other start writes the -LastR file in the
        ' same date folder; FileMode.Create replaces an existing file of that name.
        If startNo = 1 Then
            zFile = dbDirectory & Format(tarDate, "yyMMdd") & "\" & zFileName & Format(tarDate, "yyMMdd") & ".pdf"
        Else
            zFile = dbDirectory & Format(tarDate, "yyMMdd") & "\" & zFileName & Format(tarDate, "yyMMdd") & "-LastR.pdf"
        End If

        Dim doc As New Document(PageSize.A4.Rotate)  ' 用紙サイズの設定
        Dim stream As New FileStream(zFile, FileMode.Create, FileAccess.Write)
        ' The writer is attached before doc.Open, and the title and author are added before Open
        ' as well, so they go into the document info.
        PdfWriter.GetInstance(doc, stream)
        '文書にタイトル、作者を付加する
        doc.AddTitle(Format(tarDate, "yy/MM/dd") & tarZyo)
        doc.AddAuthor("サンプル作者")
        doc.Open()
        'タイトルフォント
        Dim ggg1 As New Font(BaseFont.CreateFont(F_kanriDrive() & "\windows\fonts\msgothic.ttc,0", _
                                                 "Identity-H", BaseFont.EMBEDDED), 18)
        doc.NewPage()

        '■■■■■■■■■■■■■■■■■■■■■
        '表紙
        '■■■■■■■■■■■■■■■■■■■■■
        Dim tbl As New Table(2)
        ' Width 100 is a percentage of the usable page width, and the widths are relative, giving
        ' a 1:3 column split.
        tbl.Width = 100
        '列幅を比率で設定する
        tbl.Widths = New Single() {0.25, 0.75}
        tbl.DefaultHorizontalAlignment = Element.ALIGN_CENTER
        tbl.DefaultVerticalAlignment = Element.ALIGN_MIDDLE
        tbl.Padding = 3
        tbl.Spacing = 0
        tbl.BorderColor = New iTextSharp.text.BaseColor(0, 0, 0)


        Dim cell As Cell
        cell = New Cell(New Phrase("title", ggg1))
        ' GrayFill runs from 0 for black to 1 for white, so this title cell is lighter than the
        ' heading cell at 0.6.
        cell.GrayFill = 0.8
        tbl.AddCell(cell)

        '■■■■■■■■■■■■■■■■■■■■■
        '競馬場名を入れる
        '■■■■■■■■■■■■■■■■■■■■■
        Dim zyouNa As String
        ' 名古 becomes 名古屋 in the heading; every other venue is shown as passed.
        If tarZyo = "名古" Then
            zyouNa = "名古屋"
        Else
            zyouNa = tarZyo
        End If
        cell = New Cell(New Phrase(Format(tarDate, "yyyy年M月d日 " & zyouNa & "競馬の指数"), ggg1))
        cell.GrayFill = 0.6
        tbl.AddCell(cell)
        Dim al As New ArrayList
        al.Add(New String() {"作成者", "サンプル作者"})
        al.Add(New String() {"提供日", Format(Now(), "yyyy年M月d日")})
        al.Add(New String() {"URL", "http://www.racing-index.example/"})

        'セルを作って追加する
        For Each item As String() In al
            cell = New Cell(New Phrase(item(0), ggg1))
            tbl.AddCell(cell)
            cell = New Cell(New Phrase(item(1), ggg1))
            cell.HorizontalAlignment = Element.ALIGN_RIGHT
            tbl.AddCell(cell)
        Next
        '文書に先ほど作った表を追加する
        doc.Add(tbl)
        Dim ggg2 As New Font(BaseFont.CreateFont(F_kanriDrive() & "\windows\fonts\msgothic.ttc,0", _
                                                 "Identity-H", BaseFont.EMBEDDED), 14)
        doc.Add(New Paragraph("", ggg2))
        doc.Add(New Paragraph("□グラフ凡例", ggg2))

        '凡例を出力
        Dim graph_GraphFile As String = dbDirectory & "PDF\graphMoto.jpg"
        Dim image3 As Image = Image.GetInstance(graph_GraphFile)
        image3.ScalePercent(33)
        doc.Add(image3)

        Dim image1 As Image
        Dim zyouyouRefile2 As String
        ' Each image starts on a new page; Format(RR, "00") turns race 3 into bacyu03.jpg and
        ' graph03.jpg.
        For RR = startNo To tarRno
            doc.NewPage()
            ' The scale depends on zyunkaiTousuu(RR): 0 or more than 16 gives 23%, 1 to 15 gives
            ' 27%, and exactly 16 gives 25%; values below 0 also fall into the 27% case.
            Select Case zyunkaiTousuu(RR)
                Case 0
                    zyouyouRefile2 = dbDirectory & "PDF\出力\bacyu" & Format(RR, "00") & ".jpg"
                    image1 = Image.GetInstance(zyouyouRefile2)
                    image1.ScalePercent(23)
                    doc.Add(image1)
                Case Is <= 15
                    zyouyouRefile2 = dbDirectory & "PDF\出力\bacyu" & Format(RR, "00") & ".jpg"
                    image1 = Image.GetInstance(zyouyouRefile2)
                    image1.ScalePercent(27)
                    doc.Add(image1)
                Case Is <= 16
                    zyouyouRefile2 = dbDirectory & "PDF\出力\bacyu" & Format(RR, "00") & ".jpg"
                    image1 = Image.GetInstance(zyouyouRefile2)
                    image1.ScalePercent(25)
                    doc.Add(image1)
                Case Else
                    zyouyouRefile2 = dbDirectory & "PDF\出力\bacyu" & Format(RR, "00") & ".jpg"
                    image1 = Image.GetInstance(zyouyouRefile2)
                    image1.ScalePercent(23)
                    doc.Add(image1)
            End Select

            doc.NewPage()
            zyouyouRefile2 = dbDirectory & "PDF\出力\graph" & Format(RR, "00") & ".jpg"
            image1 = Image.GetInstance(zyouyouRefile2)
            image1.ScalePercent(39)
            doc.Add(image1)

            ' Only the second graph is checked for existence; the other images are loaded without
            ' a check.
            If File.Exists(dbDirectory & "PDF\出力\graph" & Format(RR, "00") & "-2.jpg") Then
                doc.NewPage()
                zyouyouRefile2 = dbDirectory & "PDF\出力\graph" & Format(RR, "00") & "-2.jpg"
                image1 = Image.GetInstance(zyouyouRefile2)
                image1.ScalePercent(39)
                doc.Add(image1)
            End If
        Next RR
        '文書を閉じる
        doc.Close()  ' PDF文書をクローズする(重要)
        stream.Close()  ' iTextSharp.LGPLv2.Core の doc.Close はファイルを閉じない
    End Sub

    Public Sub outJpegBacyu(ByVal jpegFileName As String)

        'PDF印刷用描画
        Call drawPrintBacyuPicture()
        ' The image is saved before Dispose, with backslashes in the path turned into forward
        ' slashes; it is then released and cleared so the picture box no longer holds it.
        With frm00Main.Picture3
            If .Image IsNot Nothing Then
                .Image.Save(Replace(jpegFileName, "\", "/"), System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
            If .Image IsNot Nothing Then
                '表示されているイメージを破棄する
                .Image.Dispose()
                .Image = Nothing
            End If
        End With

    End Sub

    Public Sub outJpegGraph(ByVal jpegFileName As String)

        'PDF印刷用描画
        Call drawAllGraph()
        With frm00Main.PictureGraphAll
            If .Image IsNot Nothing Then
                .Image.Save(Replace(jpegFileName, "\", "/"), System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
            If .Image IsNot Nothing Then
                '表示されているイメージを破棄する
                .Image.Dispose()
                .Image = Nothing
            End If
        End With

    End Sub

    Sub pdfBacyu(ByVal tarFileName As String)

        Dim doc As New Document(PageSize.A4.Rotate)  ' 用紙サイズの設定
        Dim stream As New FileStream(tarFileName, FileMode.Create, FileAccess.Write)

        PdfWriter.GetInstance(doc, stream)
        doc.Open()
        doc.NewPage()


        ' test.jpg is resolved against the current working directory, not against the folder of
        ' tarFileName.
        Dim jpeg1 As Image = Image.GetInstance("test.jpg")
        jpeg1.ScalePercent(27)
        doc.Add(jpeg1)

        '文書を閉じる
        doc.Close()  ' PDF文書をクローズする(重要)
    End Sub

    Sub pdfGraph(ByVal tarFileName As String)

        Dim doc As New Document(PageSize.A4.Rotate)  ' 用紙サイズの設定
        Dim stream As New FileStream(tarFileName, FileMode.Create, FileAccess.Write)

        PdfWriter.GetInstance(doc, stream)
        doc.Open()
        doc.NewPage()
        ' Same single-image page as pdfBacyu, scaled to 26% instead of 27%.
        Dim jpeg1 As Image = Image.GetInstance("test.jpg")
        jpeg1.ScalePercent(26)
        doc.Add(jpeg1)

        '文書を閉じる
        doc.Close()  ' PDF文書をクローズする(重要)
    End Sub
End Module
