''' <summary>
''' Checks the print page's entry: a signed-in request with Page=None renders the preview shell, its
''' no-data message and close script, while a request without a session is redirected to sign-in.
''' </summary>
Public Class PreviewTests
    <Fact>
    Public Sub SignedInUserSeesThePrintPreview()
        Dim Page As String = Html("Page=None&Module=Pharmacy")
        Assert.Contains("<span id=""spTitle"">Print Preview</span>", Page)
        Assert.Contains("src=""../img/Icon_Close.jpg""", Page)
        Assert.Contains("No Data Found !", Page)
        Assert.Contains("if ('Pharmacy'", Page)
        Assert.Contains("function closewindow()", Page)
    End Sub

    <Fact>
    Public Sub RequestWithoutSessionIsSentToSignIn()
        Dim Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
        Dim Response = Client.GetAsync(Root & "/Indent/IndentPrint.aspx?Page=None&Module=Pharmacy").Result
        Assert.Equal(HttpStatusCode.Found, Response.StatusCode)
        ' The return URL is the encoded path and query, compared ignoring case.
        Assert.StartsWith("/Login.aspx?ReturnUrl=%2fIndent%2fIndentPrint.aspx%3fPage%3dNone", Response.Headers.Location.OriginalString, StringComparison.OrdinalIgnoreCase)
    End Sub
End Class
