Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography

Public Class Custom_Function

    '' HTTP类
    Public Class HTTP_WinHttp
        ''' <summary>
        ''' COM request object created once per instance and reused by every call, so proxy settings
        ''' made in the constructor and the Cookie field apply to all later requests.
        ''' </summary>
        Private WinHttp_Request As WinHttp.WinHttpRequest
        Private DataEx As New Custom_Function.Data_处理
        ''' <summary>
        ''' Sent as the Cookie request header on every request while it is non-empty; callers may
        ''' set or replace it between calls.
        ''' </summary>
        Public Cookie As String
        ''' <summary>
        ''' Response body of the last request, handed from the worker thread in HTTP_Send to
        ''' Xc_HTTP; it is set to empty when the request throws.
        ''' </summary>
        Private Html_Txt As String
        ''' <summary>
        ''' All response headers of the last request, as one raw block; CookieGet in Data_处理 can
        ''' pull the Set-Cookie values out of this text.
        ''' </summary>
        Private AlCookie As String

        ''' <summary>
        ''' Proxy setting 0 selects the default proxy behaviour first; only a non-empty Ip_Prot
        ''' switches to setting 2, which sends every request through that proxy.
        ''' </summary>
        Public Sub New(Optional ByVal Cookies As String = "", Optional ByVal Ip_Prot As String = "")
            Cookie = Cookies
            WinHttp_Request = New WinHttp.WinHttpRequest
            WinHttp_Request.SetProxy(0)
            If Ip_Prot <> "" Then
                WinHttp_Request.SetProxy(2, Ip_Prot)
            End If
        End Sub

        ''' <summary>
        ''' Header holds four strings in a fixed order: method, URL, POST body, then extra request
        ''' headers as one block of "Name: Value" lines split by CRLF.
        ''' </summary>
        Private Sub HTTP_Send(ByVal Header() As String)
            Dim Heads() As String
            Dim Head() As String
            Dim i As Integer
            Try
                With WinHttp_Request
                    ' All four WinHttp timeouts (resolve, connect, send, receive) are 5000 ms, so
                    ' a dead host ends this call in seconds rather than hanging the worker thread.
                    .SetTimeouts(5000, 5000, 5000, 5000)
                    ' Opened in asynchronous mode, so Send returns at once and WaitForResponse
                    ' below does the actual blocking on this worker thread.
                    .Open(Header(0).Trim, Header(1).Trim, True)
                    Heads = Split(Header(3).Trim, vbCrLf)
                    ' Split of an empty header block yields one empty string, so this check skips
                    ' header parsing when the caller passes no extra headers.
                    If Heads(0) <> "" Then
                        For i = 0 To Heads.Length - 1
                            ' Each line must contain ": "; the text before it is the header name
                            ' and the text after it is the value.
                            Head = Split(Heads(i), ": ")
                            .SetRequestHeader(Head(0), Head(1))
                        Next
                    End If
                    If Cookie <> "" Then
                        .SetRequestHeader("Cookie", Cookie)
                    End If
                    ' Only an exact "POST" sends the body; any other method sends none and ignores
                    ' Header(2).
                    If Header(0).Trim = "POST" Then
                        .Send(Header(2).Trim)
                    Else
                        .Send()
                    End If
                    .WaitForResponse()
                    AlCookie = .GetAllResponseHeaders
                    Html_Txt = .ResponseText
                End With
            Catch ex As Exception
                AlCookie = ""
                Html_Txt = ""
            End Try
        End Sub

        ''' <summary>
        ''' Runs the request on a separate thread and pumps the message loop with DoEvents until it
        ''' ends, so a WinForms caller stays responsive; it returns {body, raw response headers},
        ''' the pair that JsonAll._Object takes as its Html argument.
        ''' </summary>
        Public Function Xc_HTTP(ByVal Method As String, ByVal Url As String, ByVal Post As String, ByVal Header As String) As String()
            Dim Thr As New System.Threading.Thread(AddressOf HTTP_Send)
            ' The four strings are packed in the order HTTP_Send reads them: Method, Url, Post,
            ' Header.
            Thr.Start(New String() {Method, Url, Post, Header})
            Do While Thr.IsAlive
                Application.DoEvents()
            Loop
            Thr.Abort()
            Return New String() {Html_Txt, AlCookie}
        End Function
    End Class

    '' TCP类
    Public Class TCP_Socket
        ''' <summary>
        ''' Converter between space-separated hex text and byte arrays; every send and receive in
        ''' this class goes through it.
        ''' </summary>
        Private DataJinZhi As New Custom_Function.Data_转换.进制转换
        ''' <summary>
        ''' A single IPv4 TCP socket created with the object; Close sets it to Nothing, which also
        ''' ends the Data loop.
        ''' </summary>
        Private Client As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
        Private _IpStr As String
        Private _PortStr As Integer
        ''' <summary>
        ''' Hex text of the last reply, written by the DataReceive thread and read by Send_Receive
        ''' once that thread has ended.
        ''' </summary>
        Private HexStr_Txt As String
        Private TongBu_Set As Boolean

        Public Event ClientConnected(ByVal Connected_Boolean As Boolean)
        Public Event ClientClosed()
        Public Event DataArrived(ByVal Hex_value As String, ByVal Len As Integer)
        Public Event Exception(ByVal ex As System.Exception)

        ''' <summary>
        ''' One background thread running Data, started by the first Send call; it raises
        ''' DataArrived for every chunk it reads.
        ''' </summary>
        Private Send_Thread As New System.Threading.Thread(AddressOf Data)

        ''' <summary>
        ''' Connects at once. Any Exception event raised here reaches no handler, because handlers
        ''' can only be attached after the constructor returns.
        ''' </summary>
        Public Sub New(ByVal IpStr As String, ByVal PortStr As Integer)
            Try
                _IpStr = IpStr
                _PortStr = PortStr
                ConnectHost(_IpStr, _PortStr)
            Catch ex As System.Exception
                RaiseEvent Exception(ex)
            End Try
        End Sub

        ''' <summary>
        ''' IpStr must be a literal IP address; IPAddress.Parse does not resolve host names. A
        ''' failure raises Exception and also shows a message box.
        ''' </summary>
        Public Sub ConnectHost(ByVal IpStr As String, ByVal PortStr As Integer)
            Dim IpPort As System.Net.IPEndPoint
            Try
                _IpStr = IpStr
                _PortStr = PortStr
                IpPort = New System.Net.IPEndPoint(System.Net.IPAddress.Parse(_IpStr), _PortStr)
                Client.Connect(IpPort)
                If Client.Connected Then
                    RaiseEvent ClientConnected(True)
                Else
                    IpPort = Nothing
                    Client.Close()
                    RaiseEvent ClientConnected(False)
                End If
            Catch ex As System.Exception
                RaiseEvent Exception(ex)
                MsgBox(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' HexStr is space-separated hex such as "0A FF 01". This sends those bytes, waits for one
        ''' reply on a helper thread while pumping the UI, and returns the reply as hex text, "" on
        ''' a receive error or timeout, or "Err" when Send itself throws a SocketException.
        ''' </summary>
        Public Function Send_Receive(ByVal HexStr As String, Optional ByVal SendTimeout As Integer = 3000, Optional ByVal ReceiveTimeout As Integer = 3000) As Object
            Try
                HexStr_Txt = ""
                Client.SendTimeout = SendTimeout
                Client.ReceiveTimeout = ReceiveTimeout
                ' Trim removes outer spaces only; a doubled inner space gives an empty token,
                ' which HexStrToByte turns into a 0 byte.
                Client.Send(DataJinZhi.HexStrToByte(HexStr.Trim))
                Dim Thr As New System.Threading.Thread(AddressOf DataReceive)
                Thr.Start()
                Do While Thr.IsAlive
                    Application.DoEvents()
                Loop
                Thr.Abort()
                Thr = Nothing
                Return HexStr_Txt
            Catch ex As System.Net.Sockets.SocketException
                Return "Err"
            End Try
        End Function

        ''' <summary>
        ''' Blocks on Receive for at most ReceiveTimeout; a timeout throws and leaves HexStr_Txt
        ''' empty. Only the first non-empty chunk is kept, because the loop ends once RecLen is not
        ''' zero.
        ''' </summary>
        Private Sub DataReceive()
            Dim Buff() As Byte
            Dim RecLen As Integer
            Try
                ' The upper bound is 8192, so the buffer holds 8193 bytes; only the RecLen bytes
                ' actually received are copied out.
                Buff = New Byte(8192) {}
                Do While RecLen = 0
                    RecLen = Client.Receive(Buff)
                    ' Zero bytes means the peer closed the connection, so the loop ends with
                    ' HexStr_Txt still empty.
                    If RecLen = 0 Then Exit Do
                    If RecLen > 0 Then
                        Dim Bytes(RecLen - 1) As Byte
                        Array.Copy(Buff, Bytes, RecLen)
                        HexStr_Txt = DataJinZhi.ByteToHexStr(Bytes)
                    End If
                    System.Threading.Thread.Sleep(300)
                Loop
            Catch ex As System.Exception
                HexStr_Txt = ""
            End Try
        End Sub

        ''' <summary>
        ''' Fire-and-forget send: replies do not come back from this call but arrive through
        ''' DataArrived, raised by the Data thread that the first call starts.
        ''' </summary>
        Public Sub Send(ByVal HexStr As String, Optional ByVal SendTimeout As Integer = 3000, Optional ByVal ReceiveTimeout As Integer = 3000)
            Try
                Client.SendTimeout = SendTimeout
                Client.ReceiveTimeout = ReceiveTimeout
                Client.Send(DataJinZhi.HexStrToByte(HexStr.Trim))
                If Not Send_Thread.IsAlive Then
                    Send_Thread.Start()
                End If
            Catch ex As System.Net.Sockets.SocketException
            End Try
        End Sub

        ''' <summary>
        ''' Reader loop for the Send path. Each pass polls for up to 100 microseconds; when Poll
        ''' reports true it reads one chunk and raises DataArrived with the hex text and its byte
        ''' count. Handlers run on this background thread, so any UI work must be marshalled to the
        ''' UI thread. Errors pause one second and the loop goes on until Close sets Client to
        ''' Nothing.
        ''' </summary>
        Public Sub Data()
            Dim Buff(8192) As Byte
            Do
                Dim Bytes() As Byte
                Dim RecLen, ByteLen As Integer
                Dim HexValue As String
                Try
                    If Client.Poll(100, System.Net.Sockets.SelectMode.SelectWrite) Then
                        HexValue = ""
                        ByteLen = 0
                        RecLen = Client.Receive(Buff)
                        If RecLen > 0 Then
                            Bytes = New Byte(RecLen - 1) {}
                            Array.Copy(Buff, Bytes, RecLen)
                            HexValue = DataJinZhi.ByteToHexStr(Bytes)
                            ' The byte count is derived from the hex text: "01 02 03" loses its
                            ' spaces to become "010203", 6 characters / 2 = 3, which equals
                            ' RecLen.
                            ByteLen = CInt(Len(HexValue.Replace(" ", "")) / 2)
                            RaiseEvent DataArrived(HexValue, ByteLen)
                        End If
                        System.Threading.Thread.Sleep(300)
                    End If
                Catch ex As System.Exception
                    System.Threading.Thread.Sleep(1000)
                End Try
            Loop Until Client Is Nothing
        End Sub

        ''' <summary>
        ''' Setting Client to Nothing is what stops the Data loop; a second call returns early at
        ''' the Nothing check.
        ''' </summary>
        Public Sub Close()
            Try
                If Client Is Nothing Then
                    Exit Sub
                End If
                Client.Close()
                Client = Nothing
            Catch ex As System.Exception
            End Try
        End Sub
    End Class

    '' 数据转换
    Public Class Data_转换

        ''' <summary>
        ''' Decodes percent-escapes and "+" as space. A run of "%XX" groups is gathered into one
        ''' byte list and decoded in a single step with Encoding.Default, so a character that spans
        ''' several bytes comes out whole. Any error returns "".
        ''' </summary>
        Public Function URL解码(ByVal sEncodedURL As String) As String
            Dim iLoop As Integer
            Dim sRtn As String
            Dim sTmp As String
            Try
                sRtn = ""
                If Len(sEncodedURL) > 0 Then
                    For iLoop = 1 To Len(sEncodedURL)
                        sTmp = Mid(sEncodedURL, iLoop, 1)
                        sTmp = Replace(sTmp, "+", " ")
                        ' A "%" without two following characters is copied through as a literal
                        ' "%".
                        If sTmp = "%" And Len(sEncodedURL) >= iLoop + 2 Then
                            ' A character may take several escaped bytes in a row.
                            Dim Bytes As New List(Of Byte)
                            Do
                                sTmp = Mid(sEncodedURL, iLoop + 1, 2)
                                Bytes.Add(CByte("&H" & sTmp))
                                ' Each escape takes 3 characters. For "a+b%41" (length 6), the "%"
                                ' at position 4 reads "41", iLoop becomes 7, and the next
                                ' character is not "%", so the loop stops.
                                iLoop = iLoop + 3
                            Loop While Mid(sEncodedURL, iLoop, 1) = "%" And Len(sEncodedURL) >= iLoop + 2
                            ' Steps back one because the For loop adds 1; in the "a+b%41" case
                            ' iLoop goes to 6, Next makes it 7, and the loop ends with result "a
                            ' bA".
                            iLoop = iLoop - 1
                            sTmp = System.Text.Encoding.Default.GetString(Bytes.ToArray)
                        End If
                        sRtn = sRtn & sTmp
                    Next
                    Return sRtn
                Else
                    Return ""
                End If
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Characters in the allowed set pass through unchanged. Space becomes "+". Any other
        ''' character is encoded with Encoding.Default and written as "%XX" per byte. Any error
        ''' returns "".
        ''' </summary>
        Public Function URL编码(ByVal sRawURL As String) As String
            Dim iLoop As Integer
            Dim sRtn As String
            Dim sTmp As String
            Try
                sRtn = ""
                If Len(sRawURL) > 0 Then
                    For iLoop = 1 To Len(sRawURL)
                        sTmp = Mid(sRawURL, iLoop, 1)
                        If InStr(1, "1234567890ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz:/.?=_-$(){}~&", sTmp) = 0 Then
                            ' BitConverter gives "2C" for "," and "AB-CD" for a character that
                            ' encodes to two bytes; the next lines turn these into "%2C" and
                            ' "%AB%CD".
                            sTmp = BitConverter.ToString(System.Text.Encoding.Default.GetBytes(sTmp))
                            If sTmp = "20" Then
                                sTmp = "+"
                            Else
                                sTmp = "%" & sTmp.Replace("-", "%")
                            End If
                        End If
                        sRtn = sRtn & sTmp
                    Next
                    Return sRtn
                Else
                    Return ""
                End If
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' UTF-16 little-endian, two bytes per UTF-16 unit; Byte_String reverses it exactly.
        ''' </summary>
        Public Function String_Byte(ByVal Str As String) As Byte()
            Return System.Text.Encoding.Unicode.GetBytes(Str)
        End Function

        Public Function Byte_String(ByVal Byt() As Byte) As String
            Return System.Text.Encoding.Unicode.GetString(Byt)
        End Function

        ''' <summary>
        ''' Returns Unix seconds as text. The local time is moved back by intTimeZone hours, then
        ''' whole seconds since the epoch base are counted: a time 8 hours after the base with the
        ''' default zone 8 gives "0". A missing or non-date strTime uses Now, and a non-numeric zone
        ''' uses 0.
        ''' </summary>
        Public Function 时间_时间戳(ByVal strTime As Object, Optional ByVal intTimeZone As Object = 8) As String
            Dim sRtn As String = ""
            If IsNothing(strTime) Or Not IsDate(strTime) Then
                strTime = Now
            End If
            If IsNothing(intTimeZone) Or Not IsNumeric(intTimeZone) Then
                intTimeZone = 0
            End If
            sRtn = DateAdd("h", -intTimeZone, strTime)
            sRtn = DateDiff("s", "1970-1-1 0:0:0", sRtn)
            Return sRtn
        End Function

        ''' <summary>
        ''' Inverse of 时间_时间戳: it adds intTime seconds to the epoch base, then intTimeZone hours,
        ''' and returns the result in the current culture's date text. A timestamp of 0 with zone 8
        ''' yields the base plus 8 hours.
        ''' </summary>
        Public Function 时间戳_时间(ByVal intTime As Double, Optional ByVal intTimeZone As Double = 8) As String
            Dim sRtn As String = ""
            If IsNothing(intTime) Or Not IsNumeric(intTime) Then
                Return Now
            End If
            If IsNothing(intTime) Or Not IsNumeric(intTimeZone) Then
                intTimeZone = 0
            End If
            sRtn = DateAdd("s", intTime, "1970-1-1 0:0:0")
            sRtn = DateAdd("h", intTimeZone, sRtn)
            Return sRtn
        End Function

        ''' <summary>
        ''' Redraws the image into a new Bitmap and stores it as PNG, so the Base64 text is always
        ''' PNG data whatever the source format was.
        ''' </summary>
        Public Function Image_Base64(ByVal ImageByte As Image) As String
            Dim Bytes() As Byte
            Dim Length As Integer
            Dim Bmp As New Bitmap(ImageByte)
            Dim Ms As New MemoryStream
            Bmp.Save(Ms, Imaging.ImageFormat.Png)
            Length = CInt(Ms.Length)
            Bytes = New Byte(Length - 1) {}
            Ms.Position = 0
            Ms.Read(Bytes, 0, Length)
            Ms.Close()
            Return Convert.ToBase64String(Bytes)
        End Function

        Public Function Base64_Image(ByVal ImageBase64String As String) As Bitmap
            Dim Bmp As Bitmap
            Dim Bytes() As Byte = Convert.FromBase64String(ImageBase64String)
            Dim Ms As New MemoryStream(Bytes)
            Bmp = New Bitmap(Ms)
            ' The returned Bitmap is a copy, so it does not depend on the MemoryStream or on Bmp,
            ' which is disposed on the next line.
            Base64_Image = New Bitmap(Bmp)
            Bmp.Dispose()
        End Function

        ''' <summary>
        ''' Serializes to BMP format, headers included, not raw pixel data; Byte_Image can read the
        ''' result back.
        ''' </summary>
        Public Function Image_Byte(ByVal img As Bitmap) As Byte()
            Dim Ms As New MemoryStream
            img.Save(Ms, Imaging.ImageFormat.Bmp)
            Dim Bytes(CInt(Ms.Length - 1)) As Byte
            Ms.Seek(0, SeekOrigin.Begin)
            Ms.Read(Bytes, 0, CInt(Ms.Length))
            Return Bytes
        End Function

        Public Function Byte_Image(ByVal bytes() As Byte) As Bitmap
            Return CType(Image.FromStream(New MemoryStream(bytes)), Bitmap)
        End Function

        ''' <summary>
        ''' Concatenation: {1,2} plus {3} gives {1,2,3}. Neither argument may be Nothing.
        ''' </summary>
        Public Function Byte_Add(ByVal ByteA() As Byte, ByVal ByteB() As Byte) As Byte()
            Dim Bytes(ByteA.Length + ByteB.Length - 1) As Byte
            Array.Copy(ByteA, Bytes, ByteA.Length)
            Array.Copy(ByteB, 0, Bytes, ByteA.Length, ByteB.Length)
            Return Bytes
        End Function

        '' 进制转换
        Public Class 进制转换

            ''' <summary>
            ''' UTF-8 bytes as uppercase hex pairs, each followed by a space: "AB" gives "41 42 ".
            ''' Leading and trailing spaces of str are dropped first.
            ''' </summary>
            Public Function StrToHex(ByVal str As String) As Object
                Dim Bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(str.Trim)
                Return BitConverter.ToString(Bytes).Replace("-", " ") & " "
            End Function

            ''' <summary>
            ''' Expects the space-separated format from StrToHex; a token Val cannot read as hex
            ''' becomes 0, and the bytes are decoded as UTF-8.
            ''' </summary>
            Public Function HexToStr(ByVal HexStr As String) As String
                Dim Bytes() As Byte
                Dim i As Integer
                Dim HexArr() As String = Split(HexStr.Trim, " ")
                Bytes = New Byte(HexArr.Length - 1) {}
                For i = 0 To HexArr.Length - 1
                    Bytes(i) = CByte(Val("&h" & HexArr(i)))
                Next
                Return System.Text.Encoding.UTF8.GetString(Bytes)
            End Function

            ''' <summary>
            ''' str must be decimal digits. Hex gives its hex form, which is padded to an even
            ''' length and split into byte pairs: "255" gives "FF ", and "256" gives "100", padded
            ''' to "0100", which becomes "01 00 ".
            ''' </summary>
            Public Function IntToHex(ByVal str As String) As Object
                Dim sRtn As String = ""
                Dim i As Long
                Dim HexText As String = Hex(str.Trim)
                If Len(HexText) Mod 2 = 1 Then
                    HexText = "0" & HexText
                End If
                For i = 1 To Len(HexText) Step 2
                    If sRtn <> "" Then
                        sRtn = sRtn & " "
                    End If
                    sRtn = sRtn & Mid(HexText, CInt(i), 2)
                Next
                Return sRtn & " "
            End Function

            ''' <summary>
            ''' Reverses IntToHex: "01 00" loses its spaces to become "0100", which is read as hex
            ''' 256 and returned as the text "256". Values above the Long range throw.
            ''' </summary>
            Public Function HexToInt(ByVal str As String) As Object
                str = Replace(str, " ", "")
                Return CStr(CLng("&H" & str))
            End Function

            ''' <summary>
            ''' Same parsing as HexToStr but returns the raw bytes: "0A FF" gives {10, 255}. Every
            ''' token must fit in one byte, or CByte throws.
            ''' </summary>
            Public Function HexStrToByte(ByVal HexStr As String) As Byte()
                Dim Bytes() As Byte
                Dim i As Integer
                Dim HexArr() As String = Split(HexStr.Trim, " ")
                Bytes = New Byte(HexArr.Length - 1) {}
                For i = 0 To HexArr.Length - 1
                    Bytes(i) = CByte(Val("&h" & HexArr(i)))
                Next
                Return Bytes
            End Function

            ''' <summary>
            ''' Output has no trailing space, unlike StrToHex: {10, 255} gives "0A FF".
            ''' </summary>
            Public Function ByteToHexStr(ByVal bytes() As Byte) As String
                Return BitConverter.ToString(bytes).Replace("-", " ")
            End Function
        End Class
    End Class

    '' 数据算法
    Public Class Data_算法

        ''' <summary>
        ''' Lowercase hex SHA-1 of the ASCII bytes of input, 40 characters long. Non-ASCII
        ''' characters are replaced during encoding, so they all hash alike. Any error returns "".
        ''' </summary>
        Public Function SHA1编码(ByVal input As String) As String
            Dim Hash() As Byte
            Dim sRtn As String
            Dim Sha As SHA1CryptoServiceProvider
            Dim ByteValue As Byte
            Try
                sRtn = ""
                Sha = New SHA1CryptoServiceProvider
                Hash = System.Text.Encoding.ASCII.GetBytes(input)
                Hash = Sha.ComputeHash(Hash)
                For Each ByteValue In Hash
                    sRtn = sRtn & ByteValue.ToString("x2")
                Next
                Sha.Clear()
                Return sRtn
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Lowercase hex SHA-256 of the UTF-8 bytes, 64 characters long; returns "" on error.
        ''' </summary>
        Public Function SHA256编码(ByVal SourceStr As String) As String
            Try
                Dim Hash() As Byte
                Dim Sb As System.Text.StringBuilder
                Dim Sha As New SHA256CryptoServiceProvider
                Hash = Sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(SourceStr))
                Sb = New System.Text.StringBuilder
                For i As Integer = 0 To Hash.Length - 1
                    Sb.Append(Hash(i).ToString("x2"))
                Next
                Return Sb.ToString
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Lowercase hex MD5, 32 characters long, over Encoding.Default bytes, so the same text can
        ''' hash differently on machines with different system code pages.
        ''' </summary>
        Public Function Md5编码_StringToString(ByVal input As String) As String
            Dim Hash() As Byte
            Dim i As Integer
            Dim Md5 As New MD5CryptoServiceProvider
            Hash = Md5.ComputeHash(System.Text.Encoding.Default.GetBytes(input))
            Dim Sb As New System.Text.StringBuilder
            For i = 0 To Hash.Length - 1
                Sb.Append(Hash(i).ToString("x2"))
            Next
            Return Sb.ToString
        End Function

        Public Function Md5编码_ByteToString(ByVal input() As Byte) As String
            Dim Hash() As Byte
            Dim i As Integer
            Dim Md5 As New MD5CryptoServiceProvider
            Hash = Md5.ComputeHash(input)
            Dim Sb As New System.Text.StringBuilder
            For i = 0 To Hash.Length - 1
                Sb.Append(Hash(i).ToString("x2"))
            Next
            Return Sb.ToString
        End Function

        ''' <summary>
        ''' Returns the raw 16-byte digest rather than hex text.
        ''' </summary>
        Public Function Md5编码_ByteToByte(ByVal Bytes() As Byte) As Byte()
            Dim Md5 As MD5 = New MD5CryptoServiceProvider
            Return Md5.ComputeHash(Bytes)
        End Function

        ''' <summary>
        ''' The key and IV are cut or padded to the provider's byte lengths (8 for DES): "abc"
        ''' becomes "abcDDDDD" as a key and "abcTTTTT" as an IV. The text is written as UTF-8
        ''' through a CryptoStream and returned as Base64, or "" on error.
        ''' </summary>
        Public Function DES编码(ByVal SourceStr As String, ByVal myKey As String, ByVal myIV As String) As String
            Try
                Dim Cs As CryptoStream
                Dim Des As New DESCryptoServiceProvider
                Dim KeyLen As Integer = Des.Key.Length
                If myKey.Length > KeyLen Then
                    myKey = myKey.Substring(0, KeyLen)
                ElseIf myKey.Length < KeyLen Then
                    myKey = myKey.PadRight(KeyLen, "D"c)
                End If
                KeyLen = Des.IV.Length
                If myIV.Length > KeyLen Then
                    myIV = myIV.Substring(0, KeyLen)
                ElseIf myIV.Length < KeyLen Then
                    myIV = myIV.PadRight(KeyLen, "T"c)
                End If
                Des.Key = System.Text.Encoding.UTF8.GetBytes(myKey)
                Des.IV = System.Text.Encoding.UTF8.GetBytes(myIV)
                Dim Ms As New MemoryStream
                Cs = New CryptoStream(Ms, Des.CreateEncryptor, CryptoStreamMode.Write)
                Dim Sw As New StreamWriter(Cs)
                Sw.Write(SourceStr)
                Sw.Flush()
                ' FlushFinalBlock writes the last padded block; without it the Base64 output would
                ' lack the final block and DES解码 could not decrypt it.
                Cs.FlushFinalBlock()
                Ms.Flush()
                ' GetBuffer can be larger than the data written, so only Ms.Length bytes are
                ' encoded.
                Return Convert.ToBase64String(Ms.GetBuffer, 0, Convert.ToInt32(Ms.Length))
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Key and IV must be shaped exactly as in DES编码, or decryption fails. Failure returns
        ''' vbTab rather than "", so callers can tell an error apart from an empty plaintext.
        ''' </summary>
        Public Function DES解码(ByVal SourceStr As String, ByVal myKey As String, ByVal myIV As String) As String
            Try
                Dim Bytes() As Byte
                Dim Cs As CryptoStream
                Dim Des As New DESCryptoServiceProvider
                Dim KeyLen As Integer = Des.Key.Length
                If myKey.Length > KeyLen Then
                    myKey = myKey.Substring(0, KeyLen)
                ElseIf myKey.Length < KeyLen Then
                    myKey = myKey.PadRight(KeyLen, "D"c)
                End If
                KeyLen = Des.IV.Length
                If myIV.Length > KeyLen Then
                    myIV = myIV.Substring(0, KeyLen)
                ElseIf myIV.Length < KeyLen Then
                    myIV = myIV.PadRight(KeyLen, "T"c)
                End If
                Des.Key = System.Text.Encoding.UTF8.GetBytes(myKey)
                Des.IV = System.Text.Encoding.UTF8.GetBytes(myIV)
                Bytes = Convert.FromBase64String(SourceStr)
                Dim Ms As New MemoryStream(Bytes)
                Cs = New CryptoStream(Ms, Des.CreateDecryptor, CryptoStreamMode.Read)
                Dim Sr As New StreamReader(Cs)
                Return Sr.ReadToEnd
            Catch ex As Exception
                Return vbTab
            End Try
        End Function

        ''' <summary>
        ''' Encodes the text's Encoding.Default bytes; Base64解码 uses the same encoding, so the two
        ''' round-trip on one machine.
        ''' </summary>
        Public Function Base64编码(ByVal 输入 As String) As String
            Dim Bytes() As Byte = System.Text.Encoding.Default.GetBytes(输入)
            Try
                Return Convert.ToBase64String(Bytes)
            Catch ex As Exception
                MsgBox("对不起，发生了错误..." & vbCrLf & "请重试！", MsgBoxStyle.Exclamation, "对不起！")
                Return ""
            End Try
        End Function

        Public Function Base64解码(ByVal 输入 As String) As String
            Dim Bytes() As Byte
            Try
                Bytes = Convert.FromBase64String(输入)
                Return System.Text.Encoding.Default.GetString(Bytes)
            Catch ex As Exception
                MsgBox("对不起，发生了错误..." & vbCrLf & "请重试！", MsgBoxStyle.Exclamation, "对不起！")
                Return ""
            End Try
        End Function
    End Class

    '' 数据处理
    Public Class Data_处理

        ''' <summary>
        ''' Returns the text between the first QmTxt and the next HmTxt after it: "a=1;b=2" with
        ''' "a=" and ";" gives "1". An empty HmTxt returns everything after QmTxt. If either marker
        ''' is missing the result is "".
        ''' </summary>
        Public Function InStrEx(ByVal Html As String, ByVal QmTxt As String, ByVal HmTxt As String, Optional ByVal Tou_Py As Integer = 0, Optional ByVal Wei_Py As Integer = 0) As String
            Dim EndPos As Integer
            Dim StartPos As Integer
            Dim sRtn As String = ""
            If InStr(1, Html, QmTxt) = 0 Then
                sRtn = ""
            ElseIf HmTxt = "" Then
                StartPos = InStr(1, Html, QmTxt) + Len(QmTxt)
                If InStr(StartPos, Html, HmTxt) = 0 Then
                    sRtn = ""
                Else
                    sRtn = Mid(Html, StartPos)
                End If
            Else
                StartPos = InStr(1, Html, QmTxt) + Len(QmTxt)
                EndPos = InStr(StartPos, Html, HmTxt)
                If InStr(StartPos, Html, HmTxt) = 0 Then
                    sRtn = ""
                Else
                    sRtn = Mid(Html, StartPos, EndPos - StartPos)
                End If
            End If
            ' Tou_Py is a 1-based start position within the result, so 2 drops its first
            ' character.
            If Tou_Py <> 0 Then
                sRtn = Mid(sRtn, Tou_Py)
            End If
            ' Wei_Py is meant to be negative and trims that many characters from the end: -1 turns
            ' "abc" into "ab".
            If Wei_Py <> 0 Then
                sRtn = Mid(sRtn, 1, Len(sRtn) + Wei_Py)
            End If
            Return sRtn
        End Function

        ''' <summary>
        ''' Runs a JScript snippet through the ScriptControl COM object. InsLen 10 returns Unix
        ''' seconds, and any other value returns milliseconds.
        ''' </summary>
        Public Function Time_Stamp(Optional ByVal InsLen As Integer = 10) As Object
            Dim JsCode As String = ""
            If InsLen = 10 Then
                JsCode = "function Gettime(){" & vbCrLf & "return Math.round(new Date() / 1000)" & vbCrLf & "}"
            Else
                JsCode = "function Gettime(){" & vbCrLf & "return Math.round(new Date())" & vbCrLf & "}"
            End If
            Dim Js As Object = CreateObject("MSScriptControl.ScriptControl")
            Js.AllowUI = True
            Js.language = "JavaScript"
            Js.Timeout = -1
            Js.AddCode(JsCode)
            Return Js.Run("Gettime")
        End Function

        Public Function UnToCn(ByVal StrText As String) As Object
            Dim JsCode As String = "function decodeUnicode(str){str=str.replace(/\\/g,""%"");return unescape(str);}function UnToCn(str){var text=str;return decodeUnicode(text)}"
            Dim Js As Object = CreateObject("MSScriptControl.ScriptControl")
            Js.AllowUI = True
            Js.language = "JavaScript"
            Js.Timeout = -1
            Js.AddCode(JsCode)
            Return Js.Run("UnToCn", StrText)
        End Function

        ''' <summary>
        ''' Today's date shifted by PianYi days, as yyyy-MM-dd; a negative PianYi gives earlier
        ''' dates.
        ''' </summary>
        Public Function Get_Time(ByVal PianYi As Integer) As String
            Return Format(DateAdd("D", PianYi, Today), "yyyy-MM-dd")
        End Function

        ''' <summary>
        ''' Returns MaxInt random decimal digits as text; leading zeros are kept, and MaxInt 0 or
        ''' less gives "".
        ''' </summary>
        Public Function Random_Ins(ByVal MaxInt As Integer) As Object
            Dim Num As Integer
            Dim Rand As Random
            Dim sRtn As String = ""
            Rand = New Random
            For i As Integer = 1 To MaxInt
                Num = Rand.Next(0, 10)
                sRtn = sRtn & CStr(Num)
            Next
            Return sRtn
        End Function

        Public Function IpGuoLv(ByVal Ips As String) As Object
            Dim sRtn As String = ""
            For i As Integer = 1 To Ips.Length
                Dim C As String = Mid(Ips, i, 1)
                If IsNumeric(C) Or C = "." Or C = ":" Then
                    sRtn = sRtn & C
                End If
            Next
            Return sRtn
        End Function

        Public Function GZipCompress(ByVal buffer() As Byte) As Object
            Dim Gz As GZipStream
            Dim Ms As New MemoryStream
            Gz = New GZipStream(Ms, CompressionMode.Compress)
            Gz.Write(buffer, 0, buffer.Length)
            ' Closing the GZipStream writes the final compressed block into Ms; ToArray still
            ' works on the closed MemoryStream.
            Gz.Close()
            Return Ms.ToArray
        End Function

        Public Function GZipDecompress(ByVal buffer() As Byte) As Object
            Dim Gz As GZipStream
            Dim InMs As MemoryStream
            Dim OutMs As New MemoryStream
            InMs = New MemoryStream(buffer)
            Gz = New GZipStream(InMs, CompressionMode.Decompress)
            Gz.CopyTo(OutMs)
            Gz.Close()
            Return OutMs.ToArray
        End Function

        ''' <summary>
        ''' Picks one of the fixed browser User-Agent strings with equal chance on each call.
        ''' </summary>
        Public Function Random_UA() As String
            Dim Rand As Random
            Dim UA_List As New ArrayList
            UA_List.Add("Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.1 (KHTML, like Gecko) Chrome/22.0.1207.1 Safari/537.1")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/536.6 (KHTML, like Gecko) Chrome/20.0.1092.0 Safari/536.6")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.2) AppleWebKit/536.6 (KHTML, like Gecko) Chrome/20.0.1090.0 Safari/536.6")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.2; WOW64) AppleWebKit/537.1 (KHTML, like Gecko) Chrome/19.77.34.5 Safari/537.1")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.0) AppleWebKit/536.5 (KHTML, like Gecko) Chrome/19.0.1084.36 Safari/536.5")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1063.0 Safari/536.3")
            UA_List.Add("Mozilla/5.0 (Windows NT 5.1) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1063.0 Safari/536.3")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.2) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1062.0 Safari/536.3")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1062.0 Safari/536.3")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.2) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1061.1 Safari/536.3")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1061.1 Safari/536.3")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.1) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1061.1 Safari/536.3")
            UA_List.Add("Mozilla/5.0 (Windows NT 6.2) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1061.0 Safari/536.3")
            Rand = New Random
            Return UA_List(Rand.Next(UA_List.Count)).ToString
        End Function

        ''' <summary>
        ''' Splits raw response headers on "Set-Cookie" and takes, from each piece after the first,
        ''' the text between ": " and the first ";". For example, "Set-Cookie: a=1; path=/" yields
        ''' "a=1; ", a form ready for the Cookie field of HTTP_WinHttp.
        ''' </summary>
        Public Function CookieGet(ByVal Html As String) As Object
            Dim Cookies() As String = Split(Html, "Set-Cookie")
            Dim sRtn As String = ""
            For i As Integer = 1 To Cookies.Length - 1
                sRtn = sRtn & InStrEx(Cookies(i), ": ", ";") & "; "
            Next
            Return sRtn
        End Function

        '' JSON处理
        Public Class JsonAll
            ''' <summary>
            ''' Filled by _Object and read by _String, _Html and _CookieHandles, so _Object must
            ''' succeed before the others return anything useful.
            ''' </summary>
            Private Json_Str As JsonStr
            Private JSONEX As New Custom_Function.Data_处理

            ''' <summary>
            ''' After removing quoted strings, the script rejects text holding characters outside
            ''' the JSON set, then evaluates it into the global JSON variable. The script engine
            ''' itself is returned, so later eval calls can reach JSON.
            ''' </summary>
            Private Function JSON_Object(ByVal JSONString As String) As Object
                Dim Js As Object
                Try
                    Js = CreateObject("MSScriptControl.ScriptControl")
                    Js.Language = "JScript"
                    Js.AddCode("function SetJson(s){if(/[^,:{}\[\]0-9.\-+Eaeflnr-u \n\r\t]/.test(s.replace(/""(\\.|[^""\\])*""/g,''))){throw new Error('JSON');}JSON=eval('('+s+')');}")
                    Js.Run("SetJson", JSONString)
                    Return Js
                Catch ex As Exception
                    Return Nothing
                End Try
            End Function

            ''' <summary>
            ''' Html is the {body, headers} pair from Xc_HTTP. It returns True and stores both parts
            ''' only when the body contains InStrText. A script object is built only when the body
            ''' starts with "{" and ends with "}"; otherwise Json_Object stays Nothing.
            ''' </summary>
            Public Function _Object(ByVal Html() As Object, ByVal InStrText As String) As Boolean
                Try
                    Json_Str.Json_Object = Nothing
                    Json_Str.Json_String = ""
                    Json_Str.Json_Cookie = ""
                    If InStr(CStr(Html(0)), InStrText) <> 0 Then
                        If Left(CStr(Html(0)), 1) = "{" And Right(CStr(Html(0)), 1) = "}" Then
                            Json_Str.Json_Object = JSON_Object(CStr(Html(0)))
                        End If
                        Json_Str.Json_String = CStr(Html(0))
                        Json_Str.Json_Cookie = CStr(Html(1))
                        Return True
                    Else
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' With both markers left at their "Nothing" defaults, it evaluates "JSON." plus a path
            ''' such as "data.id" in the script engine. Otherwise it cuts text out of the stored
            ''' body with InStrEx. Any failure, such as a missing script object, returns "".
            ''' </summary>
            Public Function _String(ByVal JSONString As String, Optional ByVal Qm As String = "Nothing", Optional ByVal Hm As String = "Nothing") As String
                Try
                    If Qm = "Nothing" And Hm = "Nothing" Then
                        Return CStr(Json_Str.Json_Object.eval("JSON." & JSONString))
                    Else
                        Return JSONEX.InStrEx(Json_Str.Json_String, Qm, Hm)
                    End If
                Catch ex As Exception
                    Return ""
                End Try
            End Function

            Public Function _Html() As String
                Try
                    Return Json_Str.Json_String
                Catch ex As Exception
                    Return ""
                End Try
            End Function

            Public Function _CookieHandles() As String
                Try
                    Return Json_Str.Json_Cookie
                Catch ex As Exception
                    Return ""
                End Try
            End Function

            ''' <summary>
            ''' Shared state of JsonAll, reset at the start of every _Object call.
            ''' </summary>
            Private Structure JsonStr
                Public Json_Object As Object
                Public Json_String As String
                Public Json_Cookie As String
            End Structure
        End Class
    End Class

    '' 数据方法
    Public Class Data_方法
        ''' <summary>
        ''' Win32 URLDownloadToFile in its ANSI form, so URLs and paths with characters outside the
        ''' system code page cannot be passed unchanged.
        ''' </summary>
        Private Declare Ansi Function URLDownloadToFile Lib "urlmon" Alias "URLDownloadToFileA" (ByVal pCaller As Integer, ByVal szURL As String, ByVal szFileName As String, ByVal dwReserved As Integer, ByVal lpfnCB As Integer) As Integer

        Public Function DownloadToFile(ByVal nUrl As String, ByVal File_Name As String) As Boolean
            Dim Result As Integer = URLDownloadToFile(0, nUrl, File_Name, 0, 0)
            ' The API returns 0 (S_OK) on success; every other code is reported as False.
            If Result = 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Busy-waits while pumping messages so the UI keeps painting; this uses CPU for the whole
        ''' delay, and a wait of 0 still runs DoEvents at least once.
        ''' </summary>
        Public Sub DelayTime(Optional ByVal pMillSecond As Integer = 0)
            Dim Start As Integer = Environment.TickCount
            Do
                Application.DoEvents()
            Loop While Environment.TickCount <= Start + pMillSecond
        End Sub

        ''' <summary>
        ''' Copies the screen area whose top-left is (Left_X, Top_Y) into a bitmap of the given size
        ''' and saves it as JPEG. False is returned only when saving fails; a capture error throws
        ''' to the caller.
        ''' </summary>
        Public Function ScreenShot(ByVal File_Path_Name As String, ByVal Left_X As Integer, ByVal Top_Y As Integer, ByVal Img_Width As Integer, ByVal Img_Height As Integer) As Boolean
            Dim Bmp As New Bitmap(Img_Width, Img_Height)
            Dim G As Graphics = Graphics.FromImage(Bmp)
            G.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            G.CopyFromScreen(Left_X, Top_Y, 0, 0, New Size(Img_Width, Img_Height))
            G.Dispose()
            Try
                Bmp.Save(File_Path_Name, Imaging.ImageFormat.Jpeg)
                Return True
            Catch ex As Exception
                Return False
            Finally
                Bmp.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Reads the file with Encoding.Default and rejoins its lines with CRLF, leaving no line
        ''' break after the last line.
        ''' </summary>
        Public Function Get_File(ByVal File_Path_Name As String) As Object
            Dim Line As String
            Dim Sr As New StreamReader(File_Path_Name, System.Text.Encoding.Default)
            Line = ""
            Do While Not Sr.EndOfStream
                Line = Line & Sr.ReadLine & If(Sr.EndOfStream, "", vbCrLf)
            Loop
            Sr.Close()
            Return Line
        End Function

        Public Sub Open_FileOrUrl(ByVal FileOrUrl As String)
            ' Hands the string to the shell, which opens files with their associated program and
            ' URLs with the default browser.
            Process.Start(FileOrUrl)
        End Sub

        ''' <summary>
        ''' YsInx 0 is green, 1 is tomato, and any other value keeps the current colour. HuanHang
        ''' True starts a new "-&gt; hh:mm:ss &gt;&gt; " line, while False appends " &gt; Text" to
        ''' the current line.
        ''' </summary>
        Public Sub LOG_Add(ByVal RichText As RichTextBox, ByVal YsInx As Integer, ByVal Text As String, Optional ByVal HuanHang As Boolean = True)
            Try
                ' Each entry adds one "->", so the box is cleared once it holds more than 999
                ' entries, which keeps the control from growing without limit.
                If Split(RichText.Text, "->").Length > 1000 Then
                    RichText.Clear()
                End If
                RichText.SelectionStart = RichText.Text.Length
                Select Case YsInx
                    Case 0
                        RichText.SelectionColor = Color.LightGreen
                    Case 1
                        RichText.SelectionColor = Color.Tomato
                End Select
                If HuanHang Then
                    If RichText.Text = "" Then
                        ' The "hh" format is 12-hour time without AM/PM, so morning and evening
                        ' entries look alike.
                        RichText.AppendText("-> " & Format(DateTime.Now, "hh:mm:ss") & " >> " & Text)
                        RichText.ScrollToCaret()
                    Else
                        RichText.AppendText(vbCrLf & "-> " & Format(DateTime.Now, "hh:mm:ss") & " >> " & Text)
                        RichText.ScrollToCaret()
                    End If
                Else
                    RichText.AppendText(" > " & Text)
                End If
            Catch ex As Exception
                ' Any error while logging is written as its own log line rather than thrown to the
                ' caller.
                RichText.AppendText("-> " & Format(DateTime.Now, "hh:mm:ss") & " >> 加载日志的过程中错误..." & vbCrLf)
            End Try
        End Sub
    End Class

    '' 自定义方法
    Public Class 自定义方法
    End Class

End Class
