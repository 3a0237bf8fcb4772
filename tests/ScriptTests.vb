Public Class ScriptTests
    <Fact>
    Public Sub TimeStampAndUnToCnRunTheirJavaScript()
        Dim Data As New Custom_Function.Data_处理
        Assert.InRange(CDbl(Data.Time_Stamp(10)), DateTimeOffset.UtcNow.ToUnixTimeSeconds - 5, DateTimeOffset.UtcNow.ToUnixTimeSeconds + 5)
        Assert.InRange(CDbl(Data.Time_Stamp(13)), DateTimeOffset.UtcNow.ToUnixTimeMilliseconds - 5000, DateTimeOffset.UtcNow.ToUnixTimeMilliseconds + 5000)
        Assert.Equal("壁纸 wall", Data.UnToCn("\u58c1\u7eb8 wall"))
    End Sub

    <Fact>
    Public Sub JsonAllParsesAKeptBody()
        Dim Json As New Custom_Function.Data_处理.JsonAll
        Dim Body As String = "{""data"":{""list"":[{""url"":""a.jpg""},{""url"":""b.mp4""}],""name"":""壁纸""},""code"":0}"
        ' The second argument is a marker the body is checked for; a page without it, as further
        ' down, is expected to give False.
        Assert.True(Json._Object({Body, "sid=42"}, """code"""))
        Assert.Equal("b.mp4", Json._String("data.list[1].url"))
        Assert.Equal("壁纸", Json._String("data.name"))
        ' With an empty path, the two markers cut out the first text found between them.
        Assert.Equal("a.jpg", Json._String("", """url"":""", """"))
        Assert.Equal(Body, Json._Html)
        Assert.Equal("sid=42", Json._CookieHandles)

        Assert.False(Json._Object({"<html></html>", ""}, """code"""))
        Assert.True(Json._Object({"{code: alert(1)}", ""}, "code"))
        Assert.Equal("", Json._String("code"))
    End Sub
End Class
