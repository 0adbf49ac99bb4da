' Talks HTTP to the running site (./run.sh test starts it); MBOARD_URL names its address.
Public Class SiteTests
    ''' <summary>
    ''' Redirects are not followed, so a test can read the Location header of a post's answer
    ''' itself; without MBOARD_URL, requests go to the local default address.
    ''' </summary>
    Private Shared ReadOnly Site As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {
        .BaseAddress = New Uri(If(Environment.GetEnvironmentVariable("MBOARD_URL"), "http://127.0.0.1:8080/"))}

    Private Shared Function GetPage(path As String) As String
        ' Blocks on the task; a non-success status makes GetStringAsync throw, which fails the
        ' test.
        Return Site.GetStringAsync(path).Result
    End Function

    <Fact>
    Public Sub WritePageShowsTheForm()
        Dim html = GetPage("write.aspx")
        Assert.Contains("<option value=""66"">头像66</option>", html)
        Assert.DoesNotContain("头像67", html)
        Assert.Contains("src=""userface/z1.gif""", html)
        Assert.Contains("name=""btnsubmit""", html)
    End Sub

    ' Posts the write form as a browser does: its hidden fields sent back, bold, underline and centre on.
    Private Shared Function PostMessage(name As String, title As String) As HttpResponseMessage
        Dim fields As New Dictionary(Of String, String) From {
            {"txtname", name}, {"txttitle", title}, {"curFace", "5"}, {"content", "a<b> c" & vbCrLf & "[emot3][emot4" & vbLf & "x]"},
            {"dfont", "Arial"}, {"dsize", "7"}, {"dcolor", "red"},
            {"txtb", "1"}, {"txti", "0"}, {"txtu", "1"}, {"txtc", "1"}, {"btnsubmit", "发表"}}
        ' The pattern expects name, id and value in that order; each hidden field found overwrites
        ' or adds its entry, so the page's own state goes back with the post.
        Dim hidden = "<input type=""hidden"" name=""([^""]+)"" id=""[^""]+"" value=""([^""]*)"""
        For Each m As Match In Regex.Matches(GetPage("write.aspx"), hidden)
            fields(m.Groups(1).Value) = m.Groups(2).Value
        Next
        Return Site.PostAsync("write.aspx", New FormUrlEncodedContent(fields)).Result
    End Function

    <Fact>
    Public Sub PostedMessageShowsOnIndex()
        ' A fresh key in the title makes the post unique across runs, so only its row can match.
        Dim key = Guid.NewGuid().ToString("N")
        Dim answer = PostMessage("小明", "t<" & key)
        ' A stored post answers with a redirect to index.aspx; the leading slash is trimmed so
        ' rooted and relative locations both pass.
        Assert.Equal("index.aspx", answer.Headers.Location.OriginalString.TrimStart("/"c))
        ' The tempered ((?!<tr>).)* stops the match from starting at an earlier row, and
        ' Singleline lets it cross line breaks.
        Dim row = Regex.Match(GetPage("index.aspx"), "<tr>((?!<tr>).)*t&lt;" & key & ".*?</tr>",
                                                 RegexOptions.Singleline).Value
        ' Markup is encoded, line breaks become <BR>, a closed [emot3] becomes an image while the
        ' unclosed [emot4 stays text.
        For Each part In {"小明", "userface/z5.gif", "a&lt;b&gt;&nbsp;c<BR>", "image/img_bq/3.gif", "[emot4<BR> x]",
                          "<font color='red' size='7' face='Arial'><p align='center'><u><b>"}
            Assert.Contains(part, row)
        Next
    End Sub

    <Fact>
    Public Sub EmptyNameIsRefused()
        Dim key = Guid.NewGuid().ToString("N")
        ' A refusal stays on the page with status 200 instead of redirecting.
        Dim answer = PostMessage("", key)
        Assert.Equal(Net.HttpStatusCode.OK, answer.StatusCode)
        Assert.Contains("请填写姓名", answer.Content.ReadAsStringAsync().Result)
        Assert.DoesNotContain(key, GetPage("index.aspx"))
    End Sub

    <Fact>
    Public Sub VerificationCodeIsAJpeg()
        Dim answer = Site.GetAsync("validatenum.aspx").Result
        Assert.Equal("image/jpeg", answer.Content.Headers.ContentType.MediaType)
        Dim body = answer.Content.ReadAsByteArrayAsync().Result
        ' Every JPEG starts with the FF D8 start-of-image marker.
        Assert.Equal(New Byte() {&HFF, &HD8}, body.Take(2))
    End Sub
End Class
