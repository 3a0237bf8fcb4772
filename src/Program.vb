''' <summary>
''' Start: part.exe VIDEO_FILE plays the file as a dynamic wallpaper; part.exe URL FILE downloads it first.
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        If Args.Length = 0 Then
            Console.WriteLine("usage: part.exe VIDEO_FILE | part.exe URL FILE")
            Return
        End If
        Dim File As String = Args(Args.Length - 1)
        If Args.Length > 1 Then
            Dim Wallpaper As New DownFile With {.Url = Args(0), .File = File}
            Wallpaper.Down()
            Console.WriteLine(Wallpaper.DownloadFileJieGuo)
        End If
        Dim Form As New DtForm
        Form.DongTaiPlayer1.URL = File
        Form.DongTaiPlayer2.URL = File
        Application.Run(Form)
    End Sub
End Module
