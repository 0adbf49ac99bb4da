' Talks HTTP to the running site (./run.sh test starts it); MBOARD_URL names its address.
Public Class SiteTests
    Private Shared ReadOnly Site As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {
        .BaseAddress = New Uri(If(Environment.GetEnvironmentVariable("MBOARD_URL"), "http://127.0.0.1:8080/"))}

    Private Shared Function GetPage(path As String) As String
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
End Class
