''' <summary>
''' Opens a file chosen through File &gt; Open. OpenFile sets fileName, FileBytes and FileLines,
''' runs Start, then shows whatever extraInfo Start leaves in Label1.
''' </summary>
Public Class Form1

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            OpenFile(OpenFileDialog1.FileName)
        End If
    End Sub

    Public Sub OpenFile(path As String)
        fileName = path
        FileBytes = IO.File.ReadAllBytes(path)
        FileLines = IO.File.ReadAllLines(path)
        ' Clearing extraInfo and Label1 first keeps an earlier file's text from showing if Start
        ' sets none.
        extraInfo = ""
        Label1.Text = ""
        Start()
        Label1.Text = extraInfo
    End Sub
End Class
