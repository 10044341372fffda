Module EpsViewer
    ' Renders an EPS file, cropped to its bounding box, into 123.bmp in the startup folder, where
    ' Module1.Start reads it. Ghostscript (gs) does the rendering.
    Public Sub EPSView(file As String)
        Dim gs As New ProcessStartInfo("gs", "-q -dSAFER -dBATCH -dNOPAUSE -dEPSCrop -sDEVICE=bmp16m -sOutputFile=""" +
            Application.StartupPath + "/123.bmp"" """ + file + """")
        gs.UseShellExecute = False
        Process.Start(gs).WaitForExit()
    End Sub
End Module
