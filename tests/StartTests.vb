' Each test opens files from data/ through Form1.OpenFile, as File > Open does, and reads the
' pixels of the picture shown and the extraInfo that the form shows under it. Most pictures are
' 16x16, red with a blue 8x8 square at the top left.
Public Class StartTests
    Private ReadOnly form As OldPaint.Form1 = OldPaint.My.MyProject.Forms.Form1

    ' A timer closes the modal "Error!" message, so that a test that reaches it still returns.
    Private Function Open(name As String, Optional expectError As Boolean = False) As Bitmap
        Dim errorShown As Boolean = False
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If f IsNot form Then
                                            errorShown = True
                                            f.Close()
                                        End If
                                    Next
                                End Sub
        closer.Start()
        form.OpenFile(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name))
        closer.Dispose()
        Assert.Equal(expectError, errorShown)
        Return form.PictureBox1.Image
    End Function

    Private Shared Sub AssertPixel(bmp As Bitmap, x As Integer, y As Integer, expected As Color)
        Dim actual As Color = bmp.GetPixel(x, y)
        Dim distance As Integer = Math.Abs(actual.R - CInt(expected.R)) + Math.Abs(actual.G - CInt(expected.G)) + Math.Abs(actual.B - CInt(expected.B))
        Assert.True(actual.A = 255 AndAlso distance < 100, $"pixel ({x}, {y}) is {actual}, not {expected}")
    End Sub

    Private Shared Sub AssertFlag(bmp As Bitmap)
        AssertPixel(bmp, 0, 0, Color.Blue)
        AssertPixel(bmp, 15, 0, Color.Red)
        AssertPixel(bmp, 0, 15, Color.Red)
    End Sub

    <Fact>
    Public Sub ImageFromFileFormatsAreShown()
        For Each ext In {"bmp", "gif", "ico", "jpg", "rle", "tif"}
            AssertFlag(Open("pic." + ext))
        Next
    End Sub

    <Fact>
    Public Sub PalettesShowSwatchesAndCount()
        For Each name In {"a.acf", "a.clr", "neo.pal", "cw.pal"}
            Dim bmp As Bitmap = Open(name)
            AssertPixel(bmp, 12, 12, Color.Red)
            AssertPixel(bmp, 12, 32, Color.Lime)
            AssertPixel(bmp, 12, 52, Color.Blue)
            Assert.Equal("3", form.Label1.Text)
        Next
    End Sub

    <Fact>
    Public Sub PatternsAreTiledTwoByTwo()
        Dim bmp As Bitmap = Open("a.pat")
        For Each p In {New Point(4, 4), New Point(4, 11), New Point(12, 4), New Point(4, 19), New Point(24, 11), New Point(39, 19)}
            AssertPixel(bmp, p.X, p.Y, Color.Black)
        Next
        Assert.Equal(0, bmp.GetPixel(5, 4).A)
        Assert.Equal(0, bmp.GetPixel(24, 10).A)
        Assert.Equal("2x2; 2", form.Label1.Text)
    End Sub

    <Fact>
    Public Sub GreyMapsShowEachByte()
        Dim bmp As Bitmap = Open("a.gmp")
        AssertPixel(bmp, 12, 12, Color.FromArgb(10, 10, 10))
        AssertPixel(bmp, 32, 12, Color.FromArgb(200, 200, 200))
        AssertPixel(bmp, 12, 472, Color.FromArgb(10, 10, 10))
        Assert.Equal("1000", form.Label1.Text)
        bmp = Open("a.msk")
        AssertPixel(bmp, 1, 1, Color.FromArgb(10, 10, 10))
        AssertPixel(bmp, 3, 1, Color.FromArgb(200, 200, 200))
        AssertPixel(bmp, 1, 479, Color.FromArgb(10, 10, 10))
        Assert.Equal("480", form.Label1.Text)
    End Sub

    <Fact>
    Public Sub CursorIsShownAsIcon()
        AssertFlag(Open("pic.cur"))
    End Sub

    <Fact>
    Public Sub DibGetsAFileHeader()
        ' 432 bytes: the BMP file is 447 long, and 447 Mod 256 is 128 or more.
        Dim bmp As Bitmap = Open("one.dib")
        AssertPixel(bmp, 0, 0, Color.White)
        AssertPixel(bmp, 31, 95, Color.Black)
    End Sub

    <Fact>
    Public Sub MspOfBothVersionsIsShown()
        For Each name In {"v1.msp", "v2.msp"}
            Dim bmp As Bitmap = Open(name)
            AssertPixel(bmp, 0, 0, Color.White)
            AssertPixel(bmp, 8, 0, Color.Black)
            AssertPixel(bmp, 7, 3, Color.Black)
            AssertPixel(bmp, 15, 3, Color.White)
        Next
    End Sub

    <Fact>
    Public Sub DevilOverwritesTheTempFileOfAnEarlierRun()
        ' A black picture left under the name this conversion writes to, as by an earlier run.
        Dim bmp As New Bitmap(16, 16)
        Graphics.FromImage(bmp).Clear(Color.Black)
        bmp.Save(Application.StartupPath + "\temp" + OldPaint.numTemp.ToString + ".jpg", Imaging.ImageFormat.Jpeg)
        AssertFlag(Open("pic.iff"))
    End Sub

    <Fact>
    Public Sub EpsIsRenderedTheRightWayUp()
        AssertFlag(Open("pic.eps"))
    End Sub

    <Fact>
    Public Sub PcxRasAndTgaAreShownTheRightWayUp()
        For Each ext In {"pcx", "ras", "tga"}
            AssertFlag(Open("pic." + ext))
        Next
    End Sub

    <Fact>
    Public Sub BadFilesKeepThePicture()
        Dim before As New Bitmap(1, 1)
        form.PictureBox1.Image = before
        ' A count larger than the lines, and a component that overflows a Byte, show "Error!".
        For Each name In {"bad.pal", "bad.clr"}
            Assert.Same(before, Open(name, True))
        Next
        ' A file with no extension shows nothing.
        Assert.Same(before, Open("none"))
    End Sub
End Class
