''' <summary>
''' Unit tests that pin the public results of the Custom_Function helpers: text, URL, time and image
''' conversions, hex text, hashes, DES and Base64, text extraction, and the file, screen, delay and
''' log helpers. The five fields each hold one helper instance. xUnit builds a new instance of the
''' class for every test, so no test sees state left by another. Many checks feed one method's
''' output to its inverse, so changing either side of such a pair breaks them.
''' </summary>
Public Class DataTests
    Private ReadOnly Convert As New Custom_Function.Data_转换
    Private ReadOnly Hex As New Custom_Function.Data_转换.进制转换
    Private ReadOnly Algorithm As New Custom_Function.Data_算法
    Private ReadOnly Data As New Custom_Function.Data_处理
    Private ReadOnly Method As New Custom_Function.Data_方法

    <Fact>
    Public Sub ConversionsRoundTrip()
        ' URL编码 is expected to turn a space into + and to escape @ and , as upper-case %XX, while
        ' it leaves & and = alone.
        Assert.Equal("a+b&c=d%40e%2C", Convert.URL编码("a b&c=d@e,"))
        Assert.Equal("%E5%A3%81+a", Convert.URL编码("壁 a"))
        Assert.Equal("a b@c/", Convert.URL解码("a+b%40c%2F"))
        Assert.Equal("壁 a", Convert.URL解码(Convert.URL编码("壁 a")))
        Assert.Equal(New Byte() {&HC1, &H58, &H61, 0}, Convert.String_Byte("壁a"))
        Assert.Equal("壁a", Convert.Byte_String(Convert.String_Byte("壁a")))
        Assert.Equal(New Byte() {1, 2, 3}, Convert.Byte_Add({1, 2}, {3}))
        ' The default second argument behaves like an eight-hour offset: 1970-01-02 08:00:00 minus
        ' eight hours is 1970-01-02 00:00:00 UTC, which is 86400 seconds. An explicit 0 reads the
        ' same clock time as UTC.
        Assert.Equal("86400", Convert.时间_时间戳("1970-01-02 08:00:00"))
        Assert.Equal("86400", Convert.时间_时间戳("1970-01-02 00:00:00", 0))
        Assert.Equal(#1/2/1970 8:00:00 AM#, CDate(Convert.时间戳_时间(86400)))
        Assert.Equal(#1/2/1970#, CDate(Convert.时间戳_时间(86400, 0)))

        Dim Bmp As New Bitmap(3, 2)
        Bmp.SetPixel(1, 1, Color.Red)
        ' Pixel (1,1) must come back exactly red, so both image encodings must be lossless for
        ' this bitmap.
        Assert.Equal(Color.Red.ToArgb, Convert.Base64_Image(Convert.Image_Base64(Bmp)).GetPixel(1, 1).ToArgb)
        Assert.Equal(Color.Red.ToArgb, Convert.Byte_Image(Convert.Image_Byte(Bmp)).GetPixel(1, 1).ToArgb)
    End Sub

    <Fact>
    Public Sub HexConversions()
        Assert.Equal("E5 A3 81 41 ", Hex.StrToHex("壁A"))
        Assert.Equal("壁A", Hex.HexToStr("E5 A3 81 41"))
        ' 4660 is 0x1234, so IntToHex writes the value byte by byte, high byte first. 15 gives the
        ' single padded byte 0F, and every byte is followed by a space.
        Assert.Equal("12 34 ", Hex.IntToHex("4660"))
        Assert.Equal("0F ", Hex.IntToHex("15"))
        Assert.Equal("4660", Hex.HexToInt("12 34"))
        Assert.Equal(New Byte() {10, 255}, Hex.HexStrToByte("0A FF"))
        Assert.Equal("0A FF", Hex.ByteToHexStr({10, 255}))
    End Sub

    <Fact>
    Public Sub HashesDesAndBase64()
        ' These are the well-known SHA-1, SHA-256 and MD5 digests of "abc", expected as lower-case
        ' hex with no separators.
        Assert.Equal("a9993e364706816aba3e25717850c26c9cd0d89d", Algorithm.SHA1编码("abc"))
        Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad", Algorithm.SHA256编码("abc"))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Algorithm.Md5编码_StringToString("abc"))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Algorithm.Md5编码_ByteToString({97, 98, 99}))
        Assert.Equal("90-01-50-98-3C-D2-4F-B0-D6-96-3F-7D-28-E1-7F-72", BitConverter.ToString(Algorithm.Md5编码_ByteToByte({97, 98, 99})))
        Dim Secret As String = Algorithm.DES编码("壁纸 wallpaper", "key", "iv")
        Assert.NotEqual("壁纸 wallpaper", Secret)
        Assert.Equal("壁纸 wallpaper", Algorithm.DES解码(Secret, "key", "iv"))
        ' Decoding with a different key is expected to return this fixed text rather than throw.
        ' Encoding with the key 密钥 is expected to give an empty string.
        Assert.Equal(vbTab, Algorithm.DES解码(Secret, "other", "iv"))
        Assert.Equal("", Algorithm.DES编码("壁纸 wallpaper", "密钥", "iv"))
        Assert.Equal("YWJj", Algorithm.Base64编码("abc"))
        Assert.Equal("abc", Algorithm.Base64解码("YWJj"))
        ' Bad input shows the function's own message box; the timer answers it.
        Using Answer As New Timer With {.Interval = 300, .Enabled = True}
            AddHandler Answer.Tick, Sub() Application.OpenForms.Cast(Of Form).ToList.ForEach(Sub(F) F.Close())
            Assert.Equal("", Algorithm.Base64解码("not base64!"))
        End Using
    End Sub

    <Fact>
    Public Sub TextHelpers()
        Assert.Equal("x", Data.InStrEx("<a>x</a>", "<a>", "</a>"))
        Assert.Equal("v&w", Data.InStrEx("k=v&w", "k=", ""))
        Assert.Equal("", Data.InStrEx("<a>x</a>", "<b>", "</a>"))
        Assert.Equal("", Data.InStrEx("<a>x", "<a>", "</a>"))
        ' The two extra numbers shift the cut: with 2 and -1, hello loses one character at each
        ' end.
        Assert.Equal("ell", Data.InStrEx("<a>hello</a>", "<a>", "</a>", 2, -1))
        ' CookieGet keeps only the name=value part of each Set-Cookie line and ends every pair
        ' with "; ".
        Assert.Equal("a=1; b=2; ", Data.CookieGet("Set-Cookie: a=1; path=/" & vbCrLf & "Set-Cookie: b=2; path=/" & vbCrLf))
        Assert.Equal("1.2.3.4:80", Data.IpGuoLv("IP 1.2.3.4:80<br>"))
        Assert.Matches("^[0-9]{6}$", Data.Random_Ins(6))
        Assert.StartsWith("Mozilla/5.0 (Windows NT ", Data.Random_UA)
        Assert.Equal(Today.AddDays(1).ToString("yyyy-MM-dd"), Data.Get_Time(1))
        Dim Bytes() As Byte = Text.Encoding.UTF8.GetBytes("壁纸壁纸壁纸壁纸")
        Assert.Equal(Bytes, Data.GZipDecompress(Data.GZipCompress(Bytes)))
    End Sub

    <Fact>
    Public Sub FileScreenAndDelayHelpers()
        Dim Watch As Stopwatch = Stopwatch.StartNew
        Method.DelayTime(200)
        Assert.True(Watch.ElapsedMilliseconds >= 200)

        Dim File As String = IO.Path.GetTempFileName
        Assert.True(Method.ScreenShot(File, 0, 0, 40, 30))
        ' The Using block matters because Image.FromFile keeps the file locked until the image is
        ' disposed, and the same file is overwritten next. The temp file ends in .tmp, so
        ' RawFormat checks the content, not the name.
        Using Shot As Image = Image.FromFile(File)
            Assert.Equal(Imaging.ImageFormat.Jpeg, Shot.RawFormat)
            Assert.Equal(New Size(40, 30), Shot.Size)
        End Using

        IO.File.WriteAllText(File, "first" & vbLf & "last" & vbLf)
        ' Get_File is expected to turn each LF into CRLF and to drop the final line break.
        Assert.Equal("first" & vbCrLf & "last", Method.Get_File(File))

        Dim Mark As String = File & ".mark"
        IO.File.WriteAllText(File, "#!/bin/sh" & vbLf & "touch '" & Mark & "'" & vbLf)
        ' Open_FileOrUrl can only run the script once it has the execute bit, and chmod ties the
        ' test to a Unix-like host. PumpUntil then waits up to 15 seconds for the script's mark
        ' file.
        Process.Start("chmod", "+x " & File).WaitForExit()
        Method.Open_FileOrUrl(File)
        DtFormTests.PumpUntil(Function() IO.File.Exists(Mark))
        Assert.True(IO.File.Exists(Mark))
    End Sub

    <Fact>
    Public Sub LogAddWritesColouredLines()
        Dim Log As New RichTextBox
        Method.LOG_Add(Log, 0, "one")
        Method.LOG_Add(Log, 1, "two")
        Method.LOG_Add(Log, 1, "more", False)
        Dim Lines() As String = Log.Text.Split(ControlChars.Lf)
        Assert.Matches("^-> \d\d:\d\d:\d\d >> one\r?$", Lines(0))
        ' With False as the fourth argument, the text joins the previous line after " > " instead
        ' of starting a new line with its own time.
        Assert.Matches("^-> \d\d:\d\d:\d\d >> two > more$", Lines(1))
        Log.Select(Log.Text.IndexOf("one"), 3)
        Assert.Equal(Color.LightGreen.ToArgb, Log.SelectionColor.ToArgb)
        Log.Select(Log.Text.IndexOf("two"), 3)
        Assert.Equal(Color.Tomato.ToArgb, Log.SelectionColor.ToArgb)

        ' One thousand copies of the four-character "-> x" make 4000 characters. Afterwards the
        ' box holds only the new line, so LOG_Add clears a log at least this long before writing.
        Log.Text = String.Join("", Enumerable.Repeat("-> x", 1000))
        Method.LOG_Add(Log, 0, "fresh")
        Assert.Matches("^-> \d\d:\d\d:\d\d >> fresh$", Log.Text)
    End Sub
End Class
