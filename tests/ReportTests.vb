''' <summary>
''' Exercises the stock report and transaction prints. A stock report reads the first line of
''' ReportFolder/&lt;Code&gt;StockReport.txt to choose all items or one alias, and Rights decides
''' whether purchase rate, MRP and amount appear; a code leaving that folder is refused and logged.
''' Transaction prints are checked for grouping, order, item filters, rate columns and date
''' validation.
''' </summary>
Public Class ReportTests
    ''' <summary>
    ''' Writes the file the page reads for Code, then returns the text of the downloaded
    ''' StockReportPrint.pdf.
    ''' </summary>
    Private Function StockReport(ByVal Code As String, ByVal FirstLine As String, ByVal Rights As String) As String
        IO.Directory.CreateDirectory(SiteRoot & "/ReportFolder")
        IO.File.WriteAllText(SiteRoot & "/ReportFolder/" & Code & "StockReport.txt", FirstLine & vbLf)
        Return PdfText("Page=Report&Code=" & Code & "&All=0&Rights=" & Rights, "StockReportPrint.pdf")
    End Function

    <Fact>
    Public Sub StockReportOfAllItemsWithRatesForRights()
        ' Amount is quantity times purchase rate: 100 at 1.20 gives 120.00.
        Dim Text As String = StockReport("TestAll", "All", "1")
        ContainsAll(Text, "OF OUTLET : MAIN PHARMACY", "Paracetamol 500mg", "PARA500", "B101", "30/06/2027", "100.000", "Amoxicillin 250mg", "A22", "Gauze Roll",
            "Pur.", "MRP", "Amount", "1.20", "120.00", "3.50", "140.00")
        ' The batches of the other outlets are left out.
        Assert.DoesNotContain("B102", Text)
    End Sub

    <Fact>
    Public Sub StockReportOfOneAliasWithoutRights()
        Dim Text As String = StockReport("TestOne", "AMOX250", "0")
        Assert.Contains("Amoxicillin 250mg", Text)
        Assert.DoesNotContain("Paracetamol", Text)
        Assert.DoesNotContain("Pur.", Text)
    End Sub

    <Fact>
    Public Sub StockReportCodeOutsideReportFolderIsRefused()
        ' The file sits one level above ReportFolder, where ../ in Code would lead; the page must
        ' answer with HTML, not a PDF.
        IO.File.WriteAllText(SiteRoot & "/OutsideStockReport.txt", "All" & vbLf)
        Dim Response = Print("Page=Report&Code=../Outside&All=0&Rights=1")
        Assert.Equal("text/html", Response.Content.Headers.ContentType.MediaType)
        Dim Log As String = IO.File.ReadAllText(SiteRoot & "/Errorlog/ErrorLog_" & Date.Now.ToString("yyyyMMdd") & ".txt")
        Assert.Contains("LoadStockReport , Exception: Invalid report code.", Log)
    End Sub

    ''' <summary>
    ''' Empty OuCode and Type select every outlet and transaction; GetOutletTransaction stops before
    ''' the day after the To date, so 30/11 is included.
    ''' </summary>
    Private Const Transactions As String = "Page=TransactionView&OuCode=&Type=&FDate=01/11/2026&TDate=30/11/2026"

    <Fact>
    Public Sub TransactionsAreGroupedByOutletAndTransaction()
        Dim Text As String = PdfText(Transactions & "&ActualRateParam=Y&ItCode=&Alias=&Item=", "TransactionPrint.pdf")
        ContainsAll(Text, "INDENT TRANSACTION FROM 01/11/2026 TO 30/11/2026", "Outlet : MAIN PHARMACY", "Outlet : WARD PHARMACY", "Transaction : Issue", "Transaction : Receipt",
            "ISS/051", "20/11/2026", "PARA500", "casualty", "CON/021", "REC/001", "AMOX250", "REC/002", "B102", "1.20")
        Assert.DoesNotContain("REC/000", Text)
        ' Follows the query's order: outlet, then transaction, then date.
        Assert.True(Text.IndexOf("Transaction : Issue") < Text.IndexOf("Transaction : Receipt") AndAlso Text.IndexOf("Transaction : Receipt") < Text.IndexOf("Outlet : WARD PHARMACY"))
    End Sub

    <Theory>
    <InlineData("&ItCode=I2&Alias=AMOX250&Item=Amoxicillin")>
    <InlineData("&ItCode=&Alias=amox&Item=")>
    Public Sub TransactionsOfOneItem(ByVal Search As String)
        ' One row filters by code, alias and name, the other by a lowercase alias prefix alone.
        Dim Text As String = PdfText(Transactions & "&ActualRateParam=N" & Search, "TransactionPrint.pdf")
        Assert.Contains("REC/001", Text)
        Assert.DoesNotContain("ISS/051", Text)
        ' Without ActualRateParam Y the purchase rate is left out; the selling rate stays.
        Assert.Contains("5.00", Text)
        Assert.DoesNotContain("3.50", Text)
    End Sub

    <Fact>
    Public Sub BadDateShowsAnError()
        Assert.Contains("ShowError('Warning','Error in To Date');", Html("Page=TransactionView&OuCode=&ActualRateParam=Y&Type=&FDate=01/11/2026&TDate=31/02/2026&ItCode=&Alias=&Item="))
    End Sub
End Class
