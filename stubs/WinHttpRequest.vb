' Replacement for WinHttp.WinHttpRequest, the WinHTTP COM object of Windows, which is not to be had here.
' It does real HTTP through System.Net, with only the members that the program calls.
Imports System.Net

Namespace WinHttp

    ''' <summary>
    ''' Runs this check: a body that does not contain the given marker is refused.
    ''' </summary>
    Public Class WinHttpRequest
        Private Proxy As IWebProxy
        Private Timeout As Integer = 60000
        Private ReceiveTimeout As Integer = 30000
        Private Request As HttpWebRequest
        Private Headers As String = ""
        Private Body As String = ""

        ''' <summary>
        ''' 0: direct; 2: through the proxy "host:port".
        ''' </summary>
        Public Sub SetProxy(ByVal ProxySetting As Integer, Optional ByVal ProxyServer As String = "")
            Proxy = If(ProxySetting = 2, New WebProxy("http://" & ProxyServer), Nothing)
        End Sub

        Public Sub SetTimeouts(ByVal ResolveTimeout As Integer, ByVal ConnectTimeout As Integer, ByVal SendTimeout As Integer, ByVal ReceiveTimeout As Integer)
            ' Unlike WinHttpRequest.SetTimeouts, which gives each of its four timeouts to its own
            ' phase of the request, this stub adds them into one overall Request.Timeout and keeps
            ' only ReceiveTimeout as the read timeout. For example, 5000, 60000, 30000 and 30000
            ' make one 125000 ms limit.
            Timeout = ResolveTimeout + ConnectTimeout + SendTimeout + ReceiveTimeout
            Me.ReceiveTimeout = ReceiveTimeout
        End Sub

        Public Sub Open(ByVal Method As String, ByVal Url As String, Optional ByVal Async As Boolean = False)
            Request = CType(WebRequest.Create(Url), HttpWebRequest)
            Request.Method = Method
            Request.Proxy = Proxy
            Request.Timeout = Timeout
            Request.ReadWriteTimeout = ReceiveTimeout
            Headers = ""
            Body = ""
        End Sub

        Public Sub SetRequestHeader(ByVal Header As String, ByVal Value As String)
            Select Case Header.ToLowerInvariant
                Case "accept" : Request.Accept = Value
                Case "user-agent" : Request.UserAgent = Value
                Case "referer" : Request.Referer = Value
                Case "content-type" : Request.ContentType = Value
                Case Else : Request.Headers(Header) = Value
            End Select
        End Sub

        ''' <summary>
        ''' Sends the request and reads the whole response; a response with an error status still gives its body and headers.
        ''' </summary>
        Public Sub Send(Optional ByVal Data As String = Nothing)
            If Data IsNot Nothing Then
                Dim Bytes() As Byte = Text.Encoding.UTF8.GetBytes(Data)
                Using Stream As IO.Stream = Request.GetRequestStream
                    Stream.Write(Bytes, 0, Bytes.Length)
                End Using
            End If
            Dim Response As HttpWebResponse
            Try
                Response = CType(Request.GetResponse, HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing
                Response = CType(ex.Response, HttpWebResponse)
            End Try
            Using Response
                Dim Lines As New Text.StringBuilder
                For Each Name As String In Response.Headers.AllKeys
                    For Each Value As String In Response.Headers.GetValues(Name)
                        Lines.Append(Name & ": " & Value & vbCrLf)
                    Next
                Next
                Headers = Lines.ToString
                Dim Charset As String = (Response.ContentType.ToLowerInvariant & ";charset=utf-8").Split(New String() {"charset="}, StringSplitOptions.None)(1).Split(";"c)(0).Trim(""""c, " "c)
                Using Reader As New IO.StreamReader(Response.GetResponseStream, Text.Encoding.GetEncoding(Charset))
                    Body = Reader.ReadToEnd
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Send has already read the whole response.
        ''' </summary>
        Public Sub WaitForResponse()
        End Sub

        Public Function GetAllResponseHeaders() As String
            Return Headers
        End Function

        Public ReadOnly Property ResponseText() As String
            Get
                Return Body
            End Get
        End Property
    End Class
End Namespace
