''' <summary>
''' Holds module-wide shared state (file name, extra info, raw file bytes, text lines and a scratch
''' integer) and declares native entry points from the DevIL image library in DevIL.dll and
''' bin\ILU.dll.
''' </summary>
Module Module2
    Public fileName As String
    Public extraInfo As String

    Public FileBytes() As Byte
    Public FileLines() As String
    Public numTemp As Integer

    Declare Function ilLoadImage Lib "DevIL.dll" (ByVal FileName As String) As Boolean
    Declare Sub ilInit Lib "DevIL.dll" ()
    Declare Sub ilBindImage Lib "DevIL.dll" (ByVal Image As Integer)
    Declare Function ilGenImage Lib "DevIL.dll" () As Integer
    Declare Function ilSave Lib "DevIL.dll" (ByVal Type As Integer, ByVal FileName As String) As Boolean
    Declare Function ilEnable Lib "DevIL.dll" (ByVal Mode As Integer) As Boolean
    Declare Sub iluInit Lib "bin\ILU.dll" ()

End Module
