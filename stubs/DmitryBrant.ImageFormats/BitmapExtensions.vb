' A stand-in for the DmitryBrant.ImageFormats library, which no registry here serves: only the Load
' that OldPaint calls (for .pcx, .ras and .tga). It hands the decoding on to DevIL, which
' DmitryBrant.ImageFormats.dll.config maps to Debian's libIL.so.1.
Public Module BitmapExtensions
    Private Declare Sub ilInit Lib "DevIL.dll" ()
    Private Declare Function ilGenImage Lib "DevIL.dll" () As Integer
    Private Declare Sub ilBindImage Lib "DevIL.dll" (ByVal Image As Integer)
    Private Declare Sub ilDeleteImage Lib "DevIL.dll" (ByVal Image As Integer)
    Private Declare Function ilLoadImage Lib "DevIL.dll" (ByVal FileName As String) As Boolean
    Private Declare Function ilGetInteger Lib "DevIL.dll" (ByVal Mode As Integer) As Integer
    Private Declare Function ilCopyPixels Lib "DevIL.dll" (ByVal XOff As Integer, ByVal YOff As Integer, ByVal ZOff As Integer,
        ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, ByVal Format As Integer, ByVal Type As Integer,
        ByVal Data As IntPtr) As Integer

    Public Function Load(fileName As String) As Bitmap
        ilInit()
        Dim image As Integer = ilGenImage()
        ilBindImage(image)
        Try
            If Not ilLoadImage(fileName) Then
                Throw New IO.InvalidDataException(fileName)
            End If
            Dim bmp As New Bitmap(ilGetInteger(&HDE4), ilGetInteger(&HDE5), PixelFormat.Format32bppArgb)  'IL_IMAGE_WIDTH, IL_IMAGE_HEIGHT
            Dim bits As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, bmp.PixelFormat)
            ' ilCopyPixels gives the top row first, whatever order the file keeps the rows in.
            ilCopyPixels(0, 0, 0, bmp.Width, bmp.Height, 1, &H80E1, &H1401, bits.Scan0)  'IL_BGRA, IL_UNSIGNED_BYTE
            bmp.UnlockBits(bits)
            Return bmp
        Finally
            ilDeleteImage(image)
        End Try
    End Function
End Module
