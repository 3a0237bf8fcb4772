Imports System.Net
Imports System.Net.Sockets

Public Class NetworkTests
    ''' <summary>
    ''' Binding port 0 lets the system pick a free port, which is read and released. Serve uses it
    ''' for its prefix, and the failure test uses it as an address where nothing listens.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    ''' <summary>
    ''' Answers every request with Answer, on a listener of its own at 127.0.0.1; returns its address.
    ''' </summary>
    Public Shared Function Serve(ByVal Answer As Action(Of HttpListenerContext)) As String
        Dim Url As String = "http://127.0.0.1:" & FreePort() & "/"
        Dim Listener As New HttpListener
        Listener.Prefixes.Add(Url)
        Listener.Start()
        ' Requests are answered one at a time on a background task. Closing the response after
        ' Answer sends whatever Answer set, even an empty 200 or a bare 404.
        Threading.Tasks.Task.Run(Sub()
                                     Do
                                         Dim Context As HttpListenerContext = Listener.GetContext
                                         Answer(Context)
                                         Context.Response.Close()
                                     Loop
                                 End Sub)
        Return Url
    End Function

    Private Shared Sub Reply(ByVal Context As HttpListenerContext, ByVal Body As String)
        Dim Bytes() As Byte = Text.Encoding.UTF8.GetBytes(Body)
        ' The charset lets the client decode 壁纸 as UTF-8.
        Context.Response.ContentType = "text/plain; charset=utf-8"
        Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
    End Sub

    <Fact>
    Public Sub XcHttpSendsHeadersCookieAndBody()
        Dim Seen As New List(Of String)
        Dim Url As String = Serve(Sub(C)
                                      ' Each request adds two entries. The first is the method,
                                      ' path, Referer, X-Wall and Cookie joined by spaces, so a
                                      ' missing header shows as an extra space. The second is the
                                      ' body.
                                      Seen.Add(C.Request.HttpMethod & " " & C.Request.RawUrl & " " & C.Request.Headers("Referer") & " " & C.Request.Headers("X-Wall") & " " & C.Request.Headers("Cookie"))
                                      Seen.Add(New IO.StreamReader(C.Request.InputStream).ReadToEnd)
                                      C.Response.AppendHeader("Set-Cookie", "sid=42; path=/")
                                      C.Response.AppendHeader("Set-Cookie", "lang=cn; path=/")
                                      Reply(C, "壁纸 ok")
                                  End Sub)
        ' The expected Cookie a=1 shows that the first constructor argument is sent as the Cookie
        ' header of each request.
        Dim Http As New Custom_Function.HTTP_WinHttp("a=1")
        ' Extra headers are given as CRLF-separated "Name: value" lines. Result(0) is the body,
        ' and Result(1) holds the response headers, which CookieGet reduces to the two cookies.
        Dim Result() As String = Http.Xc_HTTP("GET", Url & "list", "", "Referer: http://wall/" & vbCrLf & "X-Wall: yes")
        Assert.Equal({"GET /list http://wall/ yes a=1", ""}, Seen)
        Assert.Equal("壁纸 ok", Result(0))
        Assert.Equal("sid=42; lang=cn; ", New Custom_Function.Data_处理().CookieGet(Result(1)))

        Seen.Clear()
        Result = Http.Xc_HTTP("POST", Url & "save", "name=壁纸&id=7", "Content-Type: application/x-www-form-urlencoded" & vbCrLf & "User-Agent: part")
        ' The two spaces where Referer and X-Wall stood show that headers from the previous call
        ' are not carried over. The form body arrives unchanged.
        Assert.Equal({"POST /save   a=1", "name=壁纸&id=7"}, Seen)
        Assert.Equal("壁纸 ok", Result(0))

        Seen.Clear()
        Http.Xc_HTTP("GET", Url & "one", "", "X-Wall: one")
        Assert.Equal({"GET /one  one a=1", ""}, Seen)
    End Sub

    <Fact>
    Public Sub XcHttpGoesThroughTheProxyAndFailsEmpty()
        Dim Proxy As New TcpListener(IPAddress.Loopback, 0)
        Proxy.Start()
        Dim RequestLine As String = ""
        Threading.Tasks.Task.Run(Sub()
                                     Using Client As TcpClient = Proxy.AcceptTcpClient, Stream As NetworkStream = Client.GetStream
                                         Dim Reader As New IO.StreamReader(Stream)
                                         RequestLine = Reader.ReadLine
                                         ' The headers end at the first empty line. The fixed
                                         ' reply's Content-Length of 7 matches the seven bytes of
                                         ' "proxied".
                                         Do While Reader.ReadLine <> "" : Loop
                                         Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 7" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "proxied")
                                         Stream.Write(Bytes, 0, Bytes.Length)
                                     End Using
                                 End Sub)
        ' The second constructor argument is the proxy, given as host:port. The .test name is
        ' reserved and never resolves, so only the proxy can answer, and it receives the absolute
        ' URL in its request line, as HTTP proxies do.
        Dim Result() As String = New Custom_Function.HTTP_WinHttp("", "127.0.0.1:" & CType(Proxy.LocalEndpoint, IPEndPoint).Port).Xc_HTTP("GET", "http://wallpaper.test/a.jpg", "", "")
        Assert.Equal("GET http://wallpaper.test/a.jpg HTTP/1.1", RequestLine)
        Assert.Equal("proxied", Result(0))

        ' Nothing listens on a freshly freed port, so the connection is refused. Xc_HTTP is
        ' expected to return an empty body and empty headers instead of throwing.
        Result = New Custom_Function.HTTP_WinHttp().Xc_HTTP("GET", "http://127.0.0.1:" & FreePort() & "/", "", "")
        Assert.Equal({"", ""}, Result)
    End Sub

    <Fact>
    Public Sub TcpSocketSendsHexAndReadsTheEcho()
        Dim Server As New TcpListener(IPAddress.Loopback, 0)
        Server.Start()
        Threading.Tasks.Task.Run(Sub()
                                     Using Client As TcpClient = Server.AcceptTcpClient, Stream As NetworkStream = Client.GetStream
                                         Dim Buff(255) As Byte
                                         Dim Count As Integer = Stream.Read(Buff, 0, Buff.Length)
                                         ' Echoes each chunk back until the client closes and Read
                                         ' returns 0.
                                         Do While Count > 0
                                             Stream.Write(Buff, 0, Count)
                                             Count = Stream.Read(Buff, 0, Buff.Length)
                                         Loop
                                     End Using
                                 End Sub)
        Dim Tcp As New Custom_Function.TCP_Socket("127.0.0.1", CType(Server.LocalEndpoint, IPEndPoint).Port)
        ' Send_Receive takes and returns bytes as space-separated hex, here with no trailing
        ' space.
        Assert.Equal("01 02 FF", Tcp.Send_Receive("01 02 FF"))

        Dim Arrived As New Concurrent.BlockingCollection(Of String)
        ' DataArrived carries the hex text and the byte count from the receiving thread, so the
        ' test passes it over through a BlockingCollection and waits up to 5 seconds.
        AddHandler Tcp.DataArrived, Sub(Hex, Len) Arrived.Add(Hex & "/" & Len)
        Tcp.Send("41 42 43")
        Dim Got As String = Nothing
        Assert.True(Arrived.TryTake(Got, 5000))
        Assert.Equal("41 42 43/3", Got)
        Tcp.Close()
        ' Close must end the receiving thread, which the test reaches by reflection through the
        ' private field Send_Thread.
        Dim Receiver As Threading.Thread = GetType(Custom_Function.TCP_Socket).GetField("Send_Thread", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Tcp)
        Assert.True(Receiver.Join(5000))

        ' A peer that closes without an answer gives an empty reply, not a hang.
        Threading.Tasks.Task.Run(Sub()
                                     Using Client As TcpClient = Server.AcceptTcpClient
                                         Client.GetStream.Read(New Byte(255) {}, 0, 256)
                                     End Using
                                 End Sub)
        Tcp = New Custom_Function.TCP_Socket("127.0.0.1", CType(Server.LocalEndpoint, IPEndPoint).Port)
        ' Send_Receive runs on a task so that a hang fails the 5-second Wait instead of blocking
        ' the test run.
        Dim Reply As Threading.Tasks.Task(Of Object) = Threading.Tasks.Task.Run(Function() Tcp.Send_Receive("01"))
        Assert.True(Reply.Wait(5000))
        Assert.Equal("", Reply.Result)
    End Sub
End Class
