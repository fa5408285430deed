''' <summary>
''' Builds one composite JPEG per row of 00.csv and then calls pdfZyoCreatJra to bind those JPEGs
''' into a PDF. modPdfJra needs a date in frm02Kanri's textbox. It loads the CSV rows into four
''' parallel arrays, empties the Out\ folder, and calls picAll for each filled slot. picAll tiles
''' that row's per-entry BMPs into a grid under a header line and writes the result to Out\. The
''' arrays are module state that readKaisai fills and picAll reads, so readKaisai must run before
''' any picAll call.
''' </summary>
Module Module23
    ''' <summary>
    ''' The drive is F_kanriDrive().
    ''' </summary>
    Private strJarFolder As String = F_kanriDrive() & "\VB\jraSpGraphDataLab\Picture\"            'JRA-VAN用pdf

    Private strPdfFolder As String = F_kanriDrive() & "\VB\NarTipsterGOLD\PDF_JRA\"
    ''' <summary>
    ''' Parallel arrays: slot i holds the four fields of the i-th line of 00.csv, starting at slot
    ''' 1, so slot 0 always stays empty and the caller's emptiness check skips it.
    ''' </summary>
    Private strKaiZyo(50) As String
    Private intRno(50) As Integer
    Private intRtousuu(50) As Integer
    Private strInfo(50) As String

    Private tarDate As Date

    Public Sub modPdfJra()
        If frm02Kanri.TextBox1.Text = "" Then
            MsgBox("select date!!")
            Exit Sub
        End If

        ' The text is converted implicitly to Date, so text that is not a date raises an error
        ' before any file is touched; pdfZyoCreatJra parses the same textbox again for the PDF
        ' name.
        tarDate = frm02Kanri.TextBox1.Text

        readKaisai()

        ' Dir returns the first matching file name or an empty string, so a length above 1 means
        ' Out\ holds at least one file; this check keeps Kill from raising when there is nothing
        ' to delete.
        If Len(Dir(strPdfFolder & "Out\*.*")) > 1 Then
            Kill(strPdfFolder & "Out\*.*")
        End If

        ' Runs after Out\ is cleared, so the folder ends up holding only this run's JPEGs, which
        ' pdfZyoCreatJra then opens by the same names.
        For i1 As Integer = 0 To 50
            If strKaiZyo(i1) <> "" Then
                picAll(i1)
            End If
        Next

        pdfZyoCreatJra()

        MsgBox("complet!!")

    End Sub

    ''' <summary>
    ''' Draws on a 3000 x 2100 bitmap under a 30-pixel header holding strInfo(i). Up to 16 entries
    ''' use a 4 x 4 grid of 750 x 518 cells, where 2070/4 = 517.5 rounds to even through the Integer
    ''' conversion. Larger counts use five cells per row, each 600 x 414.
    ''' </summary>
    Private Sub picAll(ByVal i As Integer)
        Dim xC, yC As Integer

        Dim jpegFileName As String

        '出力するPictureのサイズ
        frm00Main.PictureGraphAll.Width = 3000
        frm00Main.PictureGraphAll.Height = frm00Main.PictureGraphAll.Width * 0.7

        'Bitmapを作成する
        Dim bmp As New Bitmap(frm00Main.PictureGraphAll.Width, frm00Main.PictureGraphAll.Height)
        'Bitmapを扱うGraphicsを作成する
        Dim g As Graphics = Graphics.FromImage(bmp)

        '背景色
        g.Clear(Color.White)

        'まず、見出しの高さをとっておく
        Dim heightTitle As Integer = 30

        xC = 0
        yC = 0

        If intRtousuu(i) <= 16 Then
            '配置する写真のサイズを決める
            'この後はこのサイズを参照して位置を修正してゆく
            Dim widthPic As Integer = frm00Main.PictureGraphAll.Width / 4
            Dim heightPic As Integer = (frm00Main.PictureGraphAll.Height - heightTitle) / 4

            Dim gFont As New Font("MS UI Gothic", 14)
            g.DrawString(strInfo(i), gFont, Brushes.Black, 0, 0)
            gFont.Dispose()

            For i2 As Integer = 1 To intRtousuu(i)
                ' Example: entry 7 is in the second row, so xC = 750 * 2 = 1500 and yC = 518 + 30
                ' = 548.
                Select Case i2
                    Case 1, 2, 3, 4
                        xC = widthPic * (i2 - 1)
                        yC = heightTitle
                    Case 5, 6, 7, 8
                        xC = widthPic * (i2 - 5)
                        yC = heightPic * 1 + heightTitle
                    Case 9, 10, 11, 12
                        xC = widthPic * (i2 - 9)
                        yC = heightPic * 2 + heightTitle
                    Case 13, 14, 15, 16
                        xC = widthPic * (i2 - 13)
                        yC = heightPic * 3 + heightTitle
                End Select

                ' The source name joins the first CSV field, the two-digit intRno value and the
                ' two-digit entry number, so fields A and 5 with entry 3 give A0503.bmp under
                ' strJarFolder.
                g.DrawImage(Image.FromFile(Replace(strJarFolder & strKaiZyo(i) & Format(intRno(i), "00") & Format(i2, "00") & ".bmp", "\", "/")), xC, yC, widthPic, heightPic)
            Next
        Else
            '配置する写真のサイズを決める
            'この後はこのサイズを参照して位置を修正してゆく
            Dim widthPic As Integer = frm00Main.PictureGraphAll.Width / 5
            Dim heightPic As Integer = (frm00Main.PictureGraphAll.Height - heightTitle) / 5

            Dim gFont As New Font("MS UI Gothic", 14)
            g.DrawString(strInfo(i), gFont, Brushes.Black, 0, 0)
            gFont.Dispose()

            ' Example with 17 entries: entry 17 gives xC = 600 * 1 = 600 and yC = 414 * 3 + 30 =
            ' 1272.
            For i2 As Integer = 1 To intRtousuu(i)
                Select Case i2
                    Case 1, 2, 3, 4, 5
                        xC = widthPic * (i2 - 1)
                        yC = heightTitle
                    Case 6, 7, 8, 9, 10
                        xC = widthPic * (i2 - 6)
                        yC = heightPic * 1 + heightTitle
                    Case 11, 12, 13, 14, 15
                        xC = widthPic * (i2 - 11)
                        yC = heightPic * 2 + heightTitle
                    Case 16, 17, 18, 19, 20
                        xC = widthPic * (i2 - 16)
                        yC = heightPic * 3 + heightTitle
                End Select

                g.DrawImage(Image.FromFile(Replace(strJarFolder & strKaiZyo(i) & Format(intRno(i), "00") & Format(i2, "00") & ".bmp", "\", "/")), xC, yC, widthPic, heightPic)
            Next
        End If
        g.Dispose()
        ''Bitmapをピクチャボックスに表示する
        frm00Main.PictureGraphAll.Image = bmp

        frm00Main.PictureGraphAll.Visible = False

        ' This name matches the one pdfZyoCreatJra builds for its pages, for example A05.jpg for
        ' fields A and 5.
        jpegFileName = strPdfFolder & "Out\" & strKaiZyo(i) & Format(intRno(i), "00") & ".jpg"

        With frm00Main.PictureGraphAll
            If (.Image Is Nothing) = False Then
                '書き出し
                .Image.Save(Replace(jpegFileName, "\", "/"), System.Drawing.Imaging.ImageFormat.Jpeg)

                '後片付け
                '開放
                .Image.Dispose()
                'ないようにNothingを代入
                .Image = Nothing
            End If
        End With
        bmp.Dispose()
    End Sub

    ''' <summary>
    ''' Reads 00.csv as Shift_JIS. Each line needs at least four comma-separated fields, and the
    ''' second and third are converted to Integer. Reading stops at the first blank line or at end
    ''' of file, because ReadLine then returns Nothing, which compares equal to an empty string.
    ''' Slots 1 to 50 hold at most 50 lines.
    ''' </summary>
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
