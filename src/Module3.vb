''' <summary>
''' Composes the per-horse graphs into one large picture. Each routine sizes
''' frm00Main.PictureGraphAll, draws Label1's text as a header, then calls drawGraph for each horse
''' number and copies frm00Main.Picture1's image into a grid cell. drawAllGraph02 splits the field
''' into pages of up to nine in a 3 x 3 grid and saves each page as a JPEG, leaving the picture box
''' empty. drawAllGraph puts every horse on one grid and leaves the bitmap in the hidden picture
''' box. Both read the shared count R_tousuu.
''' </summary>
Module Module3
    ''' <summary>
    ''' Builds page pageNo on a 2000 x 1400 bitmap with a 30-pixel header. Each cell is 667 x 457
    ''' pixels, from 2000/3 and 1370/3 rounded by the Integer conversion. The finished image is
    ''' saved as a JPEG at jpegFileName.
    ''' </summary>
    Public Sub drawAllGraph02(ByVal jpegFileName As String, ByVal pageNo As Integer)
        Dim gFont As Font
        Dim heightTitle As Integer
        Dim widthPic As Integer
        Dim heightPic As Integer
        Dim totouN As Integer
        Dim xC, yC As Integer
        Dim strW As String

        '出力するPictureのサイズ
        frm00Main.PictureGraphAll.Width = 2000
        frm00Main.PictureGraphAll.Height = frm00Main.PictureGraphAll.Width * 0.7

        'Bitmapを作成する
        Dim bmp As New Bitmap(frm00Main.PictureGraphAll.Width, frm00Main.PictureGraphAll.Height)
        'Bitmapを扱うGraphicsを作成する
        Dim g As Graphics = Graphics.FromImage(bmp)


        '背景色
        g.Clear(Color.White)

        'まず、見出しの高さをとっておく
        heightTitle = 30

        '配置する写真のサイズを決める
        'この後はこのサイズを参照して位置を修正してゆく
        widthPic = frm00Main.PictureGraphAll.Width / 3
        heightPic = (frm00Main.PictureGraphAll.Height - heightTitle) / 3


        gFont = New Font("MS UI Gothic", 12)
        '改行部分の文字列を削除する⇒改行を消さないとエラーになる
        strW = frm00Main.Label1.Text
        strW = strW.Replace(vbCr, "").Replace(vbLf, "")
        g.DrawString(strW, gFont, Brushes.Black, 0, 0)

        ' Page 1 takes the first min(R_tousuu, 9) horses and page 2 the rest, so 14 horses give 9
        ' and 5. Any other pageNo leaves totouN at 0, so only the header is drawn and saved.
        Select Case pageNo
            Case 1
                If R_tousuu < 9 Then
                    totouN = R_tousuu
                Else
                    totouN = 9
                End If
            Case 2
                totouN = R_tousuu - 9
        End Select

        xC = 0
        yC = 0

        For i1 As Integer = 1 To totouN
            ' Horse numbers continue across pages, so cell 1 on page 2 shows horse 10;
            ' Picture1.Image is read right after each drawGraph call.
            drawGraph(i1 + (pageNo - 1) * 9)

            Select Case i1
                Case 1, 2, 3
                    xC = widthPic * (i1 - 1)
                    yC = heightTitle
                Case 4, 5, 6
                    xC = widthPic * (i1 - 4)
                    yC = heightPic * 1 + heightTitle
                ' Example for cell 8: xC = 667 * 1 = 667 and yC = 457 * 2 + 30 = 944.
                Case 7, 8, 9
                    xC = widthPic * (i1 - 7)
                    yC = heightPic * 2 + heightTitle
            End Select
            g.DrawImage(frm00Main.Picture1.Image, xC, yC, widthPic, heightPic)
        Next
        g.Dispose() : gFont.Dispose()

        'Bitmapをピクチャボックスに表示する
        frm00Main.PictureGraphAll.Image = bmp


        frm00Main.PictureGraphAll.Visible = False

        With frm00Main.PictureGraphAll
            If (.Image Is Nothing) = False Then
                '書き出し
                .Image.Save(Replace(jpegFileName, "\", "/"), System.Drawing.Imaging.ImageFormat.Jpeg)

            End If
            ' Once saved, the bitmap is released and the box is left empty, so the next call does
            ' not keep holding the previous page.
            If (.Image Is Nothing) = False Then
                '後片付け
                '開放
                .Image.Dispose()
                'ないようにNothingを代入
                .Image = Nothing
            End If
        End With
    End Sub


    ''' <summary>
    ''' This uses the same layout on a 3000 x 2100 bitmap with a 4x4 grid for up to 16 horses, and a
    ''' fifth row for horses 17 and 18. The image stays in PictureGraphAll and is not written to a file here.
    ''' </summary>
    Public Sub drawAllGraph()
        Dim gFont As Font
        Dim heightTitle As Integer
        Dim widthPic As Integer
        Dim heightPic As Integer
        Dim xC, yC As Integer
        Dim strW As String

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
        heightTitle = 30

        '配置する写真のサイズを決める
        'この後はこのサイズを参照して位置を修正してゆく
        widthPic = frm00Main.PictureGraphAll.Width / 4
        ' 3000/4 gives 750, and (2100-30)/4 = 517.5, which Integer conversion rounds to the even
        ' value 518. More than 16 horses need five rows.
        heightPic = (frm00Main.PictureGraphAll.Height - heightTitle) / IIf(R_tousuu > 16, 5, 4)


        gFont = New Font("MS UI Gothic", 14)
        '改行部分の文字列を削除する⇒改行を消さないとエラーになる
        strW = frm00Main.Label1.Text
        strW = strW.Replace(vbCr, "").Replace(vbLf, "")
        g.DrawString(strW, gFont, Brushes.Black, 0, 0)

        xC = 0
        yC = 0

        ' Horse i1 fills cell i1 in reading order; with 18 horses, heightPic is 2070/5 = 414, so
        ' horse 17 lands at xC = 0, yC = 414 * 4 + 30 = 1686.
        For i1 As Integer = 1 To R_tousuu
            drawGraph(i1)

            Select Case i1
                Case 1, 2, 3, 4
                    xC = widthPic * (i1 - 1)
                    yC = heightTitle
                Case 5, 6, 7, 8
                    xC = widthPic * (i1 - 5)
                    yC = heightPic * 1 + heightTitle
                Case 9, 10, 11, 12
                    xC = widthPic * (i1 - 9)
                    yC = heightPic * 2 + heightTitle
                Case 13, 14, 15, 16
                    xC = widthPic * (i1 - 13)
                    yC = heightPic * 3 + heightTitle
                Case 17, 18
                    xC = widthPic * (i1 - 17)
                    yC = heightPic * 4 + heightTitle
            End Select
            g.DrawImage(frm00Main.Picture1.Image, xC, yC, widthPic, heightPic)
        Next
        g.Dispose() : gFont.Dispose()

        ''Bitmapをピクチャボックスに表示する
        If frm00Main.PictureGraphAll.Image IsNot Nothing Then frm00Main.PictureGraphAll.Image.Dispose()
        frm00Main.PictureGraphAll.Image = bmp

        frm00Main.PictureGraphAll.Visible = False

    End Sub

End Module
