''' <summary>
''' Start picks a decoder from the lower-cased extension of fileName and shows the result in
''' Form1.PictureBox1. Common raster formats load directly, while palette, pattern and some
''' byte-based formats are drawn as grids of swatches on a new Bitmap. CUR and DIB files are patched
''' in memory into ICO and BMP layouts so GDI+ can read them. The code reads fileName, FileLines
''' (the text lines) and FileBytes (the raw bytes), so these must be filled before Start is called;
''' the swatch branches also store their entry count in extraInfo. Any exception in any branch ends
''' in a single "Error!" message box.
''' </summary>
Module Module1
    Public Sub Start()
        Dim numEntries As Integer
        Dim dataLine As Integer
        Dim fields As String()
        ' FileInfo only parses the path here, and its Extension keeps the leading dot.
        Dim fileInfo As New System.IO.FileInfo(fileName)  'Расширение файла
        Dim extension As String = fileInfo.Extension.ToLower     'Расширение файла в малых буквах
        ' A file with no extension gives "", which shows nothing.
        extension = Mid(extension, 2)    'Убираем точку из расширения файла
        Dim line As String
        Dim firstSpace As Integer
        Try
            ' An extension with no matching Case does nothing and leaves the picture box as it
            ' was.
            Select Case extension   'Выбираем что делать согласно правилам обработки
                Case "acf"  'ACF - Program Files, PCX
                    ' Only this exact first line is accepted; any other ACF header draws nothing.
                    If FileLines(0) = "ACF 1.0" Then
                        Dim position As Integer = -1 'Номер в массиве, с которого начинаются пиксели изображения
                        Dim k As Integer = 0 'k - пиксель
                        ' The scan records where "RGB" sits in the Models list and the entry
                        ' count, and stops at the first "Data:" line, whose next line starts the
                        ' values.
                        For i = 1 To FileLines.Length - 1
                            If Mid(FileLines(i), 1, 7) = "Models:" Then  'Определяем цвета
                                ' The text from column 8 on is everything after "Models:", and
                                ' Trim drops the separating space.
                                line = Trim(Mid(FileLines(i), 8, FileLines(i).Length - 8 + 1))
                                fields = line.Split(" "c)
                                For n = 0 To fields.Length - 1
                                    If fields(n) = "RGB" Then
                                        position = n
                                        Exit For
                                    End If
                                Next
                            End If
                            If Mid(FileLines(i), 1, 5) = "Data:" Then 'Начало пикселей
                                dataLine = i + 1
                                Exit For
                            ElseIf Mid(FileLines(i), 1, 8) = "Entries:" Then  'Количество цветов
                                ' Val reads the leading number, so a count with no digits becomes
                                ' 0.
                                numEntries = Val(Trim(Mid(FileLines(i), 9, FileLines(i).Length - 8)))
                            End If
                        Next
                        ' Without an RGB model nothing is drawn and extraInfo is not changed.
                        If position > -1 Then
                            If numEntries > FileLines.Length Then
                                Throw New System.IO.InvalidDataException()
                            End If
                            ' There is one 20-pixel column per 16 entries plus a 4-pixel margin,
                            ' and the height 324 is 16 rows of 20 plus 4. For example, 40 entries
                            ' give 3 columns, so the image is 64 wide.
                            Dim bmp As Bitmap = New Bitmap(20 * ((numEntries + 15) \ 16) + 4, 324)
                            ' Step is evaluated once, from the split "Models:" line: one value per
                            ' model plus separators. For example, "Models: CMYK RGB" gives
                            ' position 1 and step 3. Reassigning fields inside the loop does not
                            ' change it.
                            For i = dataLine + position To FileLines.Length - 1 Step fields.Length - 1 + 2
                                ' k numbers the drawn entries from 1. The loop runs to the end of
                                ' FileLines rather than stopping after numEntries entries.
                                k += 1
                                line = FileLines(i)
                                ' Tabs become spaces so the Split below also separates
                                ' tab-delimited values. Any empty field that results reads as 0
                                ' through Val.
                                For pos = 1 To line.Length
                                    If Mid(line, pos, 1) = vbTab Then
                                        Mid(line, pos, 1) = " "
                                    End If
                                Next
                                fields = line.Split(" "c)
                                Dim b(2) As Byte
                                For i2 = 0 To 2
                                    ' Mod 256 wraps large values into a Byte; for example, 300
                                    ' gives 44.
                                    b(i2) = Val(fields(i2)) Mod 256
                                Next
                                ' A Graphics object and a brush are made and disposed for each
                                ' swatch.
                                Dim graphicsImage As Graphics = Graphics.FromImage(bmp)
                                Dim bsh As SolidBrush = New SolidBrush(Color.FromArgb(b(0), b(1), b(2)))
                                ' Swatches fill columns top to bottom, 16 to a column. For
                                ' example, entry 17 gives k_x 1 and k_y 0, so its square starts at
                                ' (24, 4).
                                Dim k_y As Integer = (k - 1) Mod 16
                                Dim k_x As Integer = Int((k - 1) / 16)
                                graphicsImage.FillRectangle(bsh, 20 * k_x + 4, 4 + 20 * k_y, 16, 16)
                                graphicsImage.Dispose()
                                bsh.Dispose()
                            Next
                            ' The value is the Entries count from the header, even if fewer data
                            ' lines were drawn.
                            extraInfo = numEntries.ToString
                            Form1.PictureBox1.Image = bmp
                        End If
                    End If
                Case "bmp"  'bmp, diz, rle - Bitmap Graphic
                    Form1.PictureBox1.Image = Image.FromFile(fileName)
                Case "clr"  'CLR Files CWCLR - Color Blender files
                    If FileLines(0) = "CWCLR" Then
                        numEntries = Val(FileLines(2))
                        ' This check keeps every index i + 2 in the loop below inside FileLines.
                        If numEntries > FileLines.Length - 3 Then
                            Throw New System.IO.InvalidDataException()
                        End If
                        extraInfo = numEntries.ToString
                        ' The bitmap is square and grows with the count, though swatches use only
                        ' 16 rows. For example, 20 entries give 404 x 404.
                        Dim bmp As Bitmap = New Bitmap(20 * numEntries + 4, 20 * numEntries + 4)
                        For i = 1 To numEntries
                            line = FileLines(i + 2)
                            fields = line.Split(" "c)
                            Dim b(2) As Byte
                            For i2 = 0 To 2
                                ' There is no wrap here, so a value above 255 does not fit in a
                                ' Byte, and the Catch turns that into the error message.
                                b(i2) = Val(fields(i2))
                            Next
                            Dim graphicsImage As Graphics = Graphics.FromImage(bmp)
                            Dim bsh As SolidBrush = New SolidBrush(Color.FromArgb(b(0), b(1), b(2)))
                            Dim k_y As Integer = (i - 1) Mod 16
                            Dim k_x As Integer = Int((i - 1) / 16)
                            graphicsImage.FillRectangle(bsh, 20 * k_x + 4, 4 + 20 * k_y, 16, 16)
                            graphicsImage.Dispose()
                            bsh.Dispose()
                        Next
                        Form1.PictureBox1.Image = bmp
                    End If
                Case "cur"  'CUR Files
                    ' A single temp.ico in the startup folder is reused for every cursor.
                    If My.Computer.FileSystem.FileExists(Application.StartupPath + "\temp.ico") Then
                        My.Computer.FileSystem.DeleteFile(Application.StartupPath + "\temp.ico")
                    End If
                    System.IO.File.Copy(fileName, Application.StartupPath + "\temp.ico", True)
                    Dim fs As System.IO.FileStream
                    fs = New System.IO.FileStream(Application.StartupPath + "\temp.ico", System.IO.FileMode.Open)
                    Dim iconType As Byte = 1
                    ' Bytes 2 and 3 of an ICO/CUR header hold the type, 1 for icon and 2 for
                    ' cursor. Writing 1 makes GDI+ read the cursor copy as an icon.
                    fs.Seek(2, System.IO.SeekOrigin.Begin)
                    fs.WriteByte(iconType)
                    fs.Close()
                    ' The bytes are read into memory, and New Bitmap copies the image, so the
                    ' stream can close and the temp file can be deleted.
                    Dim icoStream As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(Application.StartupPath + "/temp.ico"))
                    Form1.PictureBox1.Image = New Bitmap(Image.FromStream(icoStream))
                    icoStream.Close()
                    Kill(Application.StartupPath + "/temp.ico")
                Case "dib"  'dib - device-independent bitmap
                    ' The array's upper bound is FileBytes.Length + 14, so it has 15 extra bytes:
                    ' a 14-byte file header in front and one zero byte at the end.
                    Dim b(FileBytes.Length + 14) As Byte
                    Array.Copy(FileBytes, 0, b, 14, FileBytes.Length)
                    b(0) = 66 'B
                    b(1) = 77 'M
                    ' Bytes 2 to 4 take the array length, low byte first. For example, a length of
                    ' 70000 gives b(4) = 1, b(3) = 17 and b(2) = 112.
                    b(4) = Int(b.Length / 65536)
                    b(3) = (b.Length - 65536 * b(4)) \ 256
                    b(2) = b.Length - 256 * b(3) - 65536 * b(4)
                    ' Byte 5, the top size byte, and the two reserved words in bytes 6 to 9 are
                    ' zero.
                    b(5) = 0
                    b(6) = 0
                    b(7) = 0
                    b(8) = 0
                    b(9) = 0
                    ' The pixels follow the info header, the three masks of a 40-byte header with
                    ' BI_BITFIELDS, and the colour table of 4 bytes a colour. For example, a one-bit
                    ' DIB with a 40-byte header and 2 colours gives 14 + 40 + 8 = 62.
                    Dim offset As Integer = 14 + FileBytes(0)
                    ' FileBytes(0) is the low byte of the info header size, and FileBytes(16) is
                    ' the low byte of the compression field, where 3 means bit-field masks.
                    If FileBytes(0) = 40 And FileBytes(16) = 3 Then
                        offset += 12
                    End If
                    ' The used-colours count is read from offset 32 of the info header, using only
                    ' its low two bytes.
                    Dim colours As Integer = FileBytes(32) + 256 * FileBytes(33)
                    ' A count of 0 with 8 or fewer bits per pixel (offset 14) means a full table
                    ' of 2 ^ bits colours. Deeper images add no table.
                    If colours = 0 And FileBytes(14) <= 8 Then
                        colours = 2 ^ FileBytes(14)
                    End If
                    offset += 4 * colours
                    ' Bytes 10 to 13 give the pixel offset, low byte first; only the low two bytes
                    ' are set.
                    b(10) = offset Mod 256
                    b(11) = offset \ 256
                    b(12) = 0
                    b(13) = 0
                    Dim bmpStream As New System.IO.MemoryStream(b)
                    Form1.PictureBox1.Image = New Bitmap(Image.FromStream(bmpStream))
                    bmpStream.Close()
                Case "eps"  'EPS - Encapsulated PostScript
                    ' The following lines expect 123.bmp in the startup folder once EPSView
                    ' returns, and they delete it after loading.
                    EpsViewer.EPSView(fileName)
                    Dim bmpStream As New System.IO.FileStream(Application.StartupPath + "/123.bmp", System.IO.FileMode.Open)
                    Form1.PictureBox1.Image = New Bitmap(Image.FromStream(bmpStream))
                    bmpStream.Close()
                    Kill(Application.StartupPath + "/123.bmp")
                Case "gif"  'GIF
                    Form1.PictureBox1.Image = Image.FromFile(fileName)
                Case "gmp"  'GMP - GEM Bitmap Format
                    ' After the two signature bytes 155 and 0, the grey data starts at byte 4.
                    If FileBytes(0) = 155 And FileBytes(1) = 0 Then
                        numEntries = FileBytes.Length - 4
                        extraInfo = numEntries.ToString
                        ' One column of 24 swatches at a 20-pixel pitch for each 24 bytes, plus
                        ' the margin. For example, 1000 data bytes give 844 x 484.
                        Dim bmp As Bitmap = New Bitmap(20 * ((numEntries + 23) \ 24) + 4, 20 * 24 + 4)
                        ' Entry i reads byte i + 3, so bytes 4 to the end each become one grey
                        ' swatch, with the same value for R, G and B.
                        For i = 1 To numEntries
                            Dim b(2) As Byte
                            b(0) = FileBytes(i + 3)
                            b(1) = FileBytes(i + 3)
                            b(2) = FileBytes(i + 3)
                            Dim graphicsImage As Graphics = Graphics.FromImage(bmp)
                            Dim bsh As SolidBrush = New SolidBrush(Color.FromArgb(b(0), b(1), b(2)))
                            Dim k_y As Integer = (i - 1) Mod 24
                            Dim k_x As Integer = Int((i - 1) / 24)
                            graphicsImage.FillRectangle(bsh, 20 * k_x + 4, 4 + 20 * k_y, 16, 16)
                            graphicsImage.Dispose()
                            bsh.Dispose()
                        Next
                        Form1.PictureBox1.Image = bmp
                    End If
                Case "ico"  'Ico - Icon Files
                    Form1.PictureBox1.Image = Image.FromFile(fileName)
                Case "jpg"  'JPG, KDC, RAW - JPEG Bitmap
                    Form1.PictureBox1.Image = Image.FromFile(fileName)
                Case "msk"  'MSK, ACL - Masking Files PM, MIL, OOC, WPG, BMW, IF, GC1, XP, CDR, WMF, JGO, WRL, WRI, 8BP. CAM. CL5. CLP. DOC
                    ' The file must start with "II" (73, 73). The first 298 bytes are skipped, and
                    ' each remaining byte becomes a grey 2 x 2 dot.
                    If FileBytes(0) = 73 And FileBytes(1) = 73 Then
                        numEntries = FileBytes.Length - 298
                        extraInfo = numEntries.ToString
                        ' Dots run in columns of 240 at a 2-pixel pitch with a 1-pixel margin. For
                        ' example, 480 bytes give a 6 x 482 image.
                        Dim bmp As Bitmap = New Bitmap(2 * ((numEntries + 239) \ 240) + 2, 2 * 240 + 2)
                        For i = 1 To numEntries
                            Dim b(2) As Byte
                            b(0) = FileBytes(i + 297)
                            b(1) = FileBytes(i + 297)
                            b(2) = FileBytes(i + 297)
                            Dim graphicsImage As Graphics = Graphics.FromImage(bmp)
                            Dim bsh As SolidBrush = New SolidBrush(Color.FromArgb(b(0), b(1), b(2)))
                            Dim k_y As Integer = (i - 1) Mod 240
                            Dim k_x As Integer = Int((i - 1) / 240)
                            graphicsImage.FillRectangle(bsh, 2 * k_x + 1, 1 + 2 * k_y, 2, 2)
                            graphicsImage.Dispose()
                            bsh.Dispose()
                        Next
                        Form1.PictureBox1.Image = bmp
                    End If
                Case "msp"  'MSP - Paint Files
                    Form1.PictureBox1.Image = MspReader.MSPView(fileName)
                Case "pal"  'PAL - Palette Files
                    If FileLines(0) = "NeoPaint Palette File" Then
                        numEntries = Val(FileLines(2))
                        If numEntries > FileLines.Length - 3 Then
                            Throw New System.IO.InvalidDataException()
                        End If
                        extraInfo = numEntries.ToString
                        Dim bmp As Bitmap = New Bitmap(20 * numEntries + 4, 20 * numEntries + 4)
                        For i = 1 To numEntries
                            line = FileLines(i + 2)
                            fields = line.Split(" "c)
                            Dim b(2) As Byte
                            For i2 = 0 To 2
                                ' Each value is multiplied by 4, so 63 gives 252. Values of 64 or
                                ' more do not fit in a Byte and raise the error message.
                                b(i2) = Val(fields(i2)) * 4
                            Next
                            Dim graphicsImage As Graphics = Graphics.FromImage(bmp)
                            Dim bsh As SolidBrush = New SolidBrush(Color.FromArgb(b(0), b(1), b(2)))
                            Dim k_y As Integer = (i - 1) Mod 16
                            Dim k_x As Integer = Int((i - 1) / 16)
                            graphicsImage.FillRectangle(bsh, 20 * k_x + 4, 4 + 20 * k_y, 16, 16)
                            graphicsImage.Dispose()
                            bsh.Dispose()
                        Next
                        Form1.PictureBox1.Image = bmp
                    ElseIf FileLines(0) = "CWPAL" Then
                        firstSpace = InStr(1, FileLines(2), " ")
                        If firstSpace = 0 Then
                            numEntries = Val(FileLines(2))
                        Else
                            numEntries = Val(Mid(FileLines(2), 1, firstSpace - 1))
                        End If
                        If numEntries > FileLines.Length - 3 Then
                            Throw New System.IO.InvalidDataException()
                        End If
                        extraInfo = numEntries.ToString
                        Dim bmp As Bitmap = New Bitmap(20 * numEntries + 4, 20 * numEntries + 4)
                        For i = 1 To numEntries
                            ' An empty line stops drawing early and leaves the remaining swatch
                            ' places blank.
                            If FileLines(i + 2) = "" Then
                                Exit For
                            End If
                            line = FileLines(i + 2)
                            fields = line.Split(" "c)
                            Dim b(2) As Byte
                            For i2 = 0 To 2
                                b(i2) = Val(fields(i2))
                            Next
                            Dim graphicsImage As Graphics = Graphics.FromImage(bmp)
                            Dim bsh As SolidBrush = New SolidBrush(Color.FromArgb(b(0), b(1), b(2)))
                            Dim k_y As Integer = (i - 1) Mod 16
                            Dim k_x As Integer = Int((i - 1) / 16)
                            graphicsImage.FillRectangle(bsh, 20 * k_x + 4, 4 + 20 * k_y, 16, 16)
                            graphicsImage.Dispose()
                            bsh.Dispose()
                        Next
                        Form1.PictureBox1.Image = bmp
                    End If
                Case "pat"  'PAT - Pattern Files
                    If FileLines(0) = "NeoPaint Pattern File" Then
                        numEntries = Val(FileLines(2))
                        If numEntries > FileLines.Length - 3 Then
                            Throw New System.IO.InvalidDataException()
                        End If
                        ' The text "2x2" fits the drawing below, where each pattern is tiled twice
                        ' in each direction.
                        extraInfo = "2x2; " + numEntries.ToString
                        ' Patterns sit in a single row, one every 20 pixels, each drawn as a 16 x
                        ' 16 block from four copies of its 8 x 8 tile.
                        Dim bmp As Bitmap = New Bitmap(20 * numEntries + 4, 20 * numEntries + 4)
                        For i = 1 To numEntries
                            line = FileLines(i + 2)
                            fields = line.Split(" "c)
                            ' Each pattern takes eight numbers, and number b1 gives column b1 of
                            ' the tile.
                            For b1 = 0 To 7
                                Dim b As Byte = Val(fields(b1))
                                ' PadLeft keeps the leading zeros so that character b2 is row b2,
                                ' with the highest bit at the top. For example, 129 gives
                                ' "10000001" and sets rows 0 and 7.
                                Dim bmpStr As String = Convert.ToString(b, 2).PadLeft(8, "0"c)
                                For b2 = 0 To 7
                                    ' The one-character string is compared with the number 1
                                    ' through VB's implicit conversion.
                                    If bmpStr.Substring(b2, 1) = 1 Then
                                        bmp.SetPixel(b1 + 20 * (i - 1) + 4, b2 + 4, Color.Black)
                                        bmp.SetPixel(b1 + 20 * (i - 1) + 4 + 8, b2 + 4, Color.Black)
                                        bmp.SetPixel(b1 + 20 * (i - 1) + 4, b2 + 4 + 8, Color.Black)
                                        bmp.SetPixel(b1 + 20 * (i - 1) + 4 + 8, b2 + 4 + 8, Color.Black)
                                    End If
                                Next
                            Next
                        Next
                        Form1.PictureBox1.Image = bmp
                    End If
                Case "pcd", "iff"  'PCD (Kodak Photo-CD Files), IFF - Amiga IFF
                    ' Overwrite is enabled so that saving over an existing temp file does not
                    ' fail.
                    ilInit()
                    ilEnable(&H620)  'IL_FILE_OVERWRITE
                    Dim il_number As Integer = ilGenImage()
                    ilBindImage(il_number)
                    ilLoadImage(fileName)
                    Dim il_jpg As Integer = &H425  'JPG
                    ' New Bitmap(path) keeps its file open, so numTemp gives each conversion its
                    ' own file name. The counter goes up only after a successful load.
                    ilSave(il_jpg, Application.StartupPath + "\temp" + numTemp.ToString + ".jpg")  'Конвертация в формат jpg
                    Dim bmp As Bitmap = New Bitmap(Application.StartupPath + "\temp" + numTemp.ToString + ".jpg")
                    Dim jpgStream As New System.IO.MemoryStream
                    ' The bitmap is re-encoded as JPEG into memory and copied again before the
                    ' stream closes.
                    bmp.Save(jpgStream, System.Drawing.Imaging.ImageFormat.Jpeg)
                    Form1.PictureBox1.Image = New Bitmap(Image.FromStream(jpgStream))
                    jpgStream.Close()
                    numTemp += 1
                Case "pcx"  'Upgrades to PCX
                    ' PCX, RAS and TGA are decoded by the DmitryBrant.ImageFormats loader.
                    Form1.PictureBox1.Image = DmitryBrant.ImageFormats.BitmapExtensions.Load(fileName)
                Case "ras"  '*.RAS
                    Form1.PictureBox1.Image = DmitryBrant.ImageFormats.BitmapExtensions.Load(fileName)
                Case "rle"  '*.RLE
                    Form1.PictureBox1.Image = Image.FromFile(fileName)
                Case "tga"  '*.TGA
                    Form1.PictureBox1.Image = DmitryBrant.ImageFormats.BitmapExtensions.Load(fileName)
                Case "tif"  '*.TIF and .TIFF
                    ' Only the three-letter extension reaches this Case, since ".tiff" yields
                    ' "tiff".
                    Form1.PictureBox1.Image = Image.FromFile(fileName)
            End Select
        Catch
            MsgBox("Error!")
        End Try
    End Sub
End Module
