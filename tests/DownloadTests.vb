''' <summary>
''' Serves a five-byte file from a local HttpListener and checks both download paths, DownFile.Down
''' and DownloadToFile, against a good URL and a missing one. The same temp file is reused: each
''' success must write the exact bytes, and each 404 must leave no file behind.
''' </summary>
Public Class DownloadTests
    <Fact>
    Public Sub DownFileAndDownloadToFileFetchOrFail()
        Dim Wallpaper() As Byte = {1, 2, 3, 0, 255}
        Dim Url As String = NetworkTests.Serve(Sub(C)
                                                   If C.Request.RawUrl = "/wall.jpg" Then
                                                       C.Response.OutputStream.Write(Wallpaper, 0, Wallpaper.Length)
                                                   Else
                                                       C.Response.StatusCode = 404
                                                   End If
                                               End Sub)
        Dim File As String = IO.Path.GetTempFileName
        Dim Down As New DownFile With {.Url = Url & "wall.jpg", .File = File}
        Down.Down()
        Assert.Equal("下载完成√", Down.DownloadFileJieGuo)
        Assert.Equal(Wallpaper, IO.File.ReadAllBytes(File))
        ' Deleting the file here lets the later Exists checks show that a failed download leaves
        ' no file.
        IO.File.Delete(File)

        Down.Url = Url & "missing.jpg"
        Down.Down()
        Assert.Equal("下载失败×", Down.DownloadFileJieGuo)
        Assert.False(IO.File.Exists(File))

        Dim Method As New Custom_Function.Data_方法
        Assert.True(Method.DownloadToFile(Url & "wall.jpg", File))
        Assert.Equal(Wallpaper, IO.File.ReadAllBytes(File))
        Assert.False(Method.DownloadToFile(Url & "missing.jpg", File))
        Assert.False(IO.File.Exists(File))
    End Sub
End Class
