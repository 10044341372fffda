''' <summary>
''' Decodes a monochrome MSP image file into a Bitmap. MSPView is the public entry: it fills
''' placeholder strings in the module-level header, then passes the path to ShowMSP. ShowMSP reads
''' the whole file, parses the little-endian 32-byte header, and picks a pixel decoder by the magic
''' string: run-length rows for "LinS" and raw packed bits for "DanM". Both decoders take each
''' byte's bits from the most significant down through GetBit, painting 0 bits black and 1 bits
''' white.
''' </summary>
Module MspReader
    Dim msp As MSPheader

    Public Structure MSPheader
        Public magic As String 'string Or filetype identification 32 (4bytes)
        Public imagewidth As Integer '(2bytes)
        Public imageheight As Integer '(2bytes)
        Public xbitmapaspectratio As Integer '(2bytes)
        Public ybitmapaspectratio As Integer '(2bytes)
        Public xprinteraspectratio As Integer '(2bytes)
        Public yprinteraspectratio As Integer '(2bytes)
        Public printerwidth As Integer '(2bytes)
        Public printerheight As Integer '(2bytes)
        Public reserved As String 'Reserved (Each field must be set to 0.) 448 (56bytes)
        Public checksum As Integer '(2 bytes)4040 Checksum - is not normally used, and can be 0.
        Public padding As String ' (6bytes)
    End Structure

    Public Function MSPView(path As String) As Bitmap
        msp.magic = Space(4)
        msp.reserved = Space(4)
        msp.padding = Space(6)
        Return ShowMSP(path)
    End Function
    Private Function ShowMSP(path As String) As Bitmap
        Dim data() As Byte
        ' The header occupies bytes 0 to 31, and pixel data follows it.
        data = IO.File.ReadAllBytes(path)
        Dim msp As MSPheader

        msp.magic = Chr(data(0)) & Chr(data(1)) & Chr(data(2)) & Chr(data(3))
        ' Each 16-bit field is little-endian, so bytes 64 and 1 give a width of 64 + 256 * 1 =
        ' 320.
        msp.imagewidth = data(4) + 256 * data(5)
        msp.imageheight = data(6) + 256 * data(7)
        msp.xbitmapaspectratio = data(8) + 256 * data(9)
        msp.ybitmapaspectratio = data(10) + 256 * data(11)
        msp.xprinteraspectratio = data(12) + 256 * data(13)
        msp.yprinteraspectratio = data(14) + 256 * data(15)
        msp.printerwidth = data(16) + 256 * data(17)
        msp.printerheight = data(18) + 256 * data(19)
        ' Bytes 20 and 21 are skipped, and padding takes the 8 bytes from 24 to 31.
        msp.checksum = data(22) + 256 * data(23)
        msp.padding = Chr(data(24)) & Chr(data(25)) & Chr(data(26)) & Chr(data(27)) & Chr(data(28)) & Chr(data(29)) & Chr(data(30)) & Chr(data(31))
        Dim rowData() As Byte
        ' Pixels are written 8 per byte, so a row can run past the width by up to 7 columns. For
        ' example, a width of 10 needs 16 columns, and the 8 spare columns in each direction hold
        ' them. Any other magic returns this bitmap unpainted.
        Dim imageObject As New Bitmap(msp.imagewidth + 8, msp.imageheight + 8)
        Dim xresult As Integer
        Dim b As Integer
        Dim imageWidth As Integer = msp.imagewidth
        Dim imageHeight As Integer = msp.imageheight
        Dim count As Long
        Dim c, j, k, x, y As Integer

        If msp.magic = "LinS" Then
            Dim rowLength(imageHeight - 1) As Integer
            Dim bitPositions(8) As Integer
            Dim pointer As Integer = 32
            Dim row As Integer
            Dim runType As Integer

            ' One 16-bit byte count per row follows the header, so row data starts at 32 + 2 *
            ' height, which is 432 for a height of 200.
            For row = 0 To imageHeight - 1
                rowLength(row) = data(pointer) + 256 * data(pointer + 1)
                pointer = pointer + 2
            Next row

            For c = 0 To 7
                ' The masks run 1, 2, 4 up to 128, and bitPositions(7 - k) starts at 128, so the
                ' leftmost pixel comes from the high bit.
                bitPositions(c) = 2 ^ c
            Next c

            xresult = 2
            'Arrangement of data array: comp-order(low, high), bit order(hi to low)

            For row = 0 To imageHeight - 1
                ' Copies this row's bytes out of the file so count can index them from 0.
                ReDim rowData(0)
                For c = 1 To rowLength(row)
                    ReDim Preserve rowData(c - 1)
                    rowData(c - 1) = data(pointer)
                    pointer = pointer + 1
                Next c
                ' count walks the row's bytes and j is the next pixel column.
                count = 0
                j = 0
                Do
                    runType = rowData(count)
                    count = count + 1
                    ' A zero byte is followed by a repeat count and a pattern byte, so 0, 3, 255
                    ' gives 24 white pixels.
                    If runType = 0 Then 'a run
                        x = rowData(count)
                        count = count + 1
                        y = rowData(count)
                        count = count + 1

                        For r = 0 To x - 1 'repeat "run" amount of times

                            For k = 0 To 7 'check each bit in the byte
                                xresult = GetBit(y, bitPositions(7 - k))
                                If xresult = 0 Then
                                    imageObject.SetPixel(j, row, Color.Black)
                                Else
                                    imageObject.SetPixel(j, row, Color.White)
                                End If
                                j = j + 1
                            Next k

                        Next r
                    Else 'raw data of runType length
                        ' A nonzero first byte n means the next n bytes are literal pattern bytes,
                        ' giving 8 pixels each.
                        For r = 0 To runType - 1
                            y = rowData(count)
                            count = count + 1

                            For k = 0 To 7 'check each bit in the byte
                                xresult = GetBit(y, bitPositions(7 - k))
                                If xresult = 0 Then
                                    imageObject.SetPixel(j, row, Color.Black)
                                Else
                                    imageObject.SetPixel(j, row, Color.White)
                                End If
                                j = j + 1
                            Next k
                        Next r
                    End If

                Loop Until count = rowLength(row)

            Next row

        ElseIf msp.magic = "DanM" Then
            Dim bitPositions(8) As Integer
            Dim x1, y1 As Integer
            For c = 0 To 7
                bitPositions(c) = 2 ^ c
            Next c

            ' Rows are uncompressed and start right after the header. Each row takes whole bytes,
            ' since the inner loop finishes all 8 bits before testing the width, so a width of 10
            ' uses 2 bytes per row.
            count = 32
            y1 = 0
            Do
                x1 = 0
                Do
                    xresult = data(count)
                    count = count + 1

                    For b = 0 To 7
                        k = GetBit(xresult, bitPositions(7 - b))
                        If k = 0 Then
                            imageObject.SetPixel(x1, y1, Color.Black)
                        Else
                            imageObject.SetPixel(x1, y1, Color.White)
                        End If
                        x1 = x1 + 1
                    Next b
                Loop While x1 < imageWidth
                y1 = y1 + 1
            Loop While y1 < imageHeight

        End If
        ShowMSP = imageObject
        ' Processes pending window messages before returning.
        Application.DoEvents()
    End Function

    ''' <summary>
    ''' Returns 1 when any bit of the mask is set in number, otherwise 0. Callers pass single-bit
    ''' masks, and the return type is implicitly Object.
    ''' </summary>
    Private Function GetBit(ByVal number As Integer, ByVal bit As Integer)
        Dim val As Integer
        val = number And bit
        If val <> 0 Then
            GetBit = 1
        Else
            GetBit = 0
        End If

    End Function

End Module
