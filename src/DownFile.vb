' Downloads the resource at Url into the path in File, then stores a status text in
' DownloadFileJieGuo; set both fields before calling Down.
Option Explicit On

''' <summary>
''' 下载壁纸类
''' </summary>
Public Class DownFile
    Public Url As String
    Public File As String
    Public DownloadFileJieGuo As String
    Private Declare Function URLDownloadToFile Lib "urlmon" Alias "URLDownloadToFileA" (ByVal pCaller As Integer, ByVal szURL As String, ByVal szFileName As String, ByVal dwReserved As Integer, ByVal lpfnCB As Integer) As Integer
    Public Sub Down()
        Dim Result As Integer
        Result = URLDownloadToFile(0, Url, File, 0, 0)
        ' Zero is S_OK; any nonzero HRESULT counts as failure.
        If Result = 0 Then
            '0表示文件下载完成
            DownloadFileJieGuo = "下载完成√"
        Else
            DownloadFileJieGuo = "下载失败×"
        End If
    End Sub
End Class
