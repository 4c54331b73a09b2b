''' <summary>Requests to the site that start.sh serves (SITE_URL, else http://127.0.0.1:8080), as a browser makes them.</summary>
Public Module Site
    Public ReadOnly Root As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    ''' <summary>The site's folder (src/), where the prints read ReportFolder/ and write Errorlog/.</summary>
    Public ReadOnly SiteRoot As String = Environment.GetEnvironmentVariable("SITE_ROOT")

    ''' <summary>A client signed in through the sign-in stand-in, as the user of outlet O1 of clinic H1.</summary>
    Public Function SignedIn() As HttpClient
        Dim Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
        Assert.Equal(HttpStatusCode.Found, Client.GetAsync(Root & "/Login.aspx?UserName=anna&HoCode=H1&HoName=LAKE%20CLINIC&OutletCode=O1&OutletName=MAIN%20PHARMACY&ReturnUrl=%2F").Result.StatusCode)
        Return Client
    End Function

    ''' <summary>The page's answer to a signed-in request with this query.</summary>
    Public Function Print(ByVal Query As String) As HttpResponseMessage
        Return SignedIn().GetAsync(Root & "/Indent/IndentPrint.aspx?" & Query).Result
    End Function

    Public Function Html(ByVal Query As String) As String
        Dim Response = Print(Query)
        Assert.Equal("text/html", Response.Content.Headers.ContentType.MediaType)
        Return Response.Content.ReadAsStringAsync().Result
    End Function

    Public Sub ContainsAll(ByVal Text As String, ByVal ParamArray Expected() As String)
        For Each Part In Expected
            Assert.Contains(Part, Text)
        Next
    End Sub

    ''' <summary>The text of the PDF that a print downloads as FileName, read back by pdftotext.</summary>
    Public Function PdfText(ByVal Query As String, ByVal FileName As String) As String
        Dim Response = Print(Query)
        Assert.Equal("application/pdf", Response.Content.Headers.ContentType.MediaType)
        Assert.Equal(FileName, Response.Content.Headers.ContentDisposition.FileName)
        Dim Pdf As String = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(Pdf, Response.Content.ReadAsByteArrayAsync().Result)
        Dim Reader = Process.Start(New ProcessStartInfo("pdftotext", "-layout " & Pdf & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Text As String = Reader.StandardOutput.ReadToEnd()
        Reader.WaitForExit()
        Return Text
    End Function
End Module
